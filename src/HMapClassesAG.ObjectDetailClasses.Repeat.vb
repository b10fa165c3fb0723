Imports System.ComponentModel
Imports TORTERIO.TORTERIOTools

Partial Public Class HMapClassesAG
    Partial Public Class AGPunkt
        Inherits HMapClassBaseAG


#Region "Decl Detail Objects Classes"

        Partial Public Class AGPunktDetail_selectedObject
            Inherits HMapObjects.HMapBlock

            ''' <summary>
            ''' Always returns True. The outcome of the insert is not reported back.
            ''' </summary>
            Public Shared Function startCommand(ByRef HMapBlockObj As HMapObjects.HMapBlock) As Boolean
                Dim ReturnValue As Boolean = True

                With HMapBlockObj
                    Dim lname As String = .LayerName
                    Dim bname As String = .BlockName

                    ' The check ignores case, so "Schacht.dwg" is kept as it is, while "Schacht"
                    ' becomes "Schacht.DWG".
                    If Not bname.ToUpper.EndsWith(".DWG") Then bname += ".DWG"
                    Call TORTERIO.TORTERIOAcadConn.TORTERIOAcConn.AcSetFocus()
                    Call AcadInsertSimulate(bname, False, , True, lname)
                End With

                Return ReturnValue
            End Function

        End Class

#End Region

    End Class

    Partial Public Class AGBoesch
        Inherits HMapClassBaseAG


#Region "Decl Detail Objects Classes"

        Partial Public Class AGBoeschDetail
            Inherits HMapObjects.HMapSigBoesch

            Shared Function startCommand(ByRef HMapObj As HMapObjects.HMapSigBoesch) As Boolean
                ' The result of saveAsDefaults is not checked, so the command starts even when
                ' saving failed.
                Call saveAsDefaults(HMapObj)
                Call AppGlobal.HMapCommandStartFromInternal("createSigBoesch")
            End Function


            Shared Function saveAsDefaults(ByRef HMapObj As HMapObjects.HMapSigBoesch) As Boolean
                Dim ReturnValue As Boolean = True

                ' Any exception while saving is turned into a message and a False result. It does
                ' not reach the caller.
                Try
                    Call HMapObjects.HMapSigBoesch.savePropertiesAsDefaults(HMapObj)

                    '===== save settings for recall
                    Call My.Settings.Save()

                Catch ex As Exception
                    Call TORTERIOMessaging.MessageAdd2("Fehler bei Böschung Vorgaben speichern", ex)

                    ReturnValue = False
                End Try


                Return ReturnValue
            End Function
        End Class

#End Region

    End Class

    Partial Public Class AGMauer
        Inherits HMapClassBaseAG


#Region "Decl Detail Objects Classes"

        Partial Public Class AGMauerDetail
            Inherits HMapObjects.HMapSigMauer

            Shared Function startCommand(ByRef HMapObj As HMapObjects.HMapSigMauer) As Boolean
                Dim ReturnValue As Boolean
                Call saveAsDefaults(HMapObj)

                ' The mode was already saved as a default above. A value other than the two keys
                ' saves it but starts no command.
                Select Case pMauerDefBy
                    Case "DefByWidth"
                        'Funktion zum Dialog starten
                        Call AppGlobal.HMapCommandStartFromInternal("createSigMauer1K")
                    Case "DefByBorders"
                        'Funktion zum Dialog starten
                        Call AppGlobal.HMapCommandStartFromInternal("createSigMauer2K")
                    Case Else
                    'nothing
                End Select

                Return ReturnValue
            End Function

            Shared Function saveAsDefaults(ByRef HMapObj As HMapObjects.HMapSigMauer) As Boolean
                Dim ReturnValue As Boolean = True

                Try
                    Call HMapObjects.HMapSigMauer.savePropertiesAsDefaults(HMapObj)

                    '===== save settings for recall
                    If pMauerOffsetDist > 0 Then
                        ' The settings file is written only when the value changed.
                        If Not My.Settings.HMapSig_MauerOffsetDist = pMauerOffsetDist Then
                            My.Settings.HMapSig_MauerOffsetDist = pMauerOffsetDist
                            Call My.Settings.Save()
                        End If
                    End If

                    ' Unlike the width, the mode is stored without a range check. Any string
                    ' assigned to MauerDefBy ends up in the settings.
                    If Not pMauerDefBy = My.Settings.HMapAG_Mauer_DefBy Then
                        My.Settings.HMapAG_Mauer_DefBy = pMauerDefBy
                        Call My.Settings.Save()
                    End If

                Catch ex As Exception
                    Call TORTERIOMessaging.MessageAdd2("Fehler bei Mauer Vorgaben speichern", ex)

                    ReturnValue = False
                End Try


                Return ReturnValue
            End Function

            '=== pMauerDefBy
            Private Shared pMauerDefBy As String = My.Settings.HMapAG_Mauer_DefBy
            <Browsable(True)>
            <DisplayName("Definition durch")>
            <Description("Definition Mauerbreite durch Angabe von Zahl/Breite oder durch 2 Kanten/Polylinien.")>
            <Category("Zusatz-Einstellungen")>
            Public Property MauerDefBy() As String
                Get
                    Return pMauerDefBy
                End Get
                Set(ByVal Value As String)
                    pMauerDefBy = Value
                End Set
            End Property


            '=== inital übergebene Mauerbreite
            Private Shared pMauerOffsetDist As Double = My.Settings.HMapSig_MauerOffsetDist
            <Browsable(True)>
            <DisplayName("Mauerbreite")>
            <Description("Breite der Mauer (Abstand für Versetzen).")>
            <Category("Zusatz-Einstellungen")>
            Public Property MauerOffsetDist() As Double
                Get
                    Return pMauerOffsetDist
                End Get
                Set(ByVal Value As Double)
                    'Wert zuweisen
                    If Value > 0.0 Then
                        pMauerOffsetDist = Value
                    Else
                        MsgBox("Ungültiger Wert für Mauerbreite, Wert muss > 0 sein")
                    End If
                End Set

            End Property


        End Class

#End Region

    End Class


    Partial Public Class AGTreppe
        Inherits HMapClassBaseAG


#Region "Decl Detail Objects Classes"

        Partial Public Class AGTreppeDetail
            Inherits HMapObjects.HMapSigTreppe

            ''' <summary>
            ''' These fields are loaded from settings once per session. startCommand then overwrites
            ''' them from the passed object.
            ''' </summary>
            Private Shared pDist As Double = My.Settings.HMapSig_TreppeDist
            Private Shared pType As Integer = My.Settings.HMapSig_TreppeType

            Shared Function startCommand(ByRef HMapObj As HMapObjects.HMapSigTreppe) As Boolean
                ' These values are copied before saveAsDefaults runs, because saveAsDefaults
                ' compares the shared fields, not the object, against the settings.
                pDist = HMapObj.Dist
                pType = HMapObj.CalcType
                Call saveAsDefaults(HMapObj)
                Call AppGlobal.HMapCommandStartFromInternal("createSigTreppe")
            End Function


            Shared Function saveAsDefaults(ByRef HMapObj As HMapObjects.HMapSigTreppe) As Boolean
                Dim ReturnValue As Boolean = True

                Try
                    Call HMapObjects.HMapSigTreppe.savePropertiesAsDefaults(HMapObj)

                    '===== save settings for recall
                    If Not pDist = My.Settings.HMapSig_TreppeDist Then
                        ' A distance of zero or less is never stored, and the last positive
                        ' distance remains the default.
                        If pDist > 0 Then
                            My.Settings.HMapSig_TreppeDist = pDist
                            Call My.Settings.Save()
                        End If
                    End If
                    If Not pType = My.Settings.HMapSig_TreppeType Then
                        My.Settings.HMapSig_TreppeType = pType
                        Call My.Settings.Save()
                    End If


                Catch ex As Exception
                    Call TORTERIOMessaging.MessageAdd2("Fehler bei Treppe Vorgaben speichern", ex)

                    ReturnValue = False
                End Try


                Return ReturnValue
            End Function
        End Class

#End Region

    End Class

    Partial Public Class AGZaun
        Inherits HMapClassBaseAG

#Region "Decl Detail Objects Classes"

        Partial Public Class AGZaunDetail
            Inherits HMapObjects.HMapSigZaun

            Shared Function startCommand(ByRef HMapObj As HMapObjects.HMapSigZaun) As Boolean
                Call saveAsDefaults(HMapObj)

                With HMapObj
                    ' CalcType 0 to 4 selects the command with the same suffix, e.g. 2 starts
                    ' "createSigZaun2". Any other value saves the defaults but starts nothing.
                    Select Case .CalcType
                        Case 0
                            Call AppGlobal.HMapCommandStartFromInternal("createSigZaun0")
                        Case 1
                            Call AppGlobal.HMapCommandStartFromInternal("createSigZaun1")
                        Case 2
                            Call AppGlobal.HMapCommandStartFromInternal("createSigZaun2")
                        Case 3
                            Call AppGlobal.HMapCommandStartFromInternal("createSigZaun3")
                        Case 4
                            Call AppGlobal.HMapCommandStartFromInternal("createSigZaun4")
                    End Select
                End With
            End Function


            Shared Function saveAsDefaults(ByRef HMapObj As HMapObjects.HMapSigZaun) As Boolean
                Dim ReturnValue As Boolean = True

                Try
                    Call HMapObjects.HMapSigZaun.savePropertiesAsDefaults(HMapObj)

                    '===== save settings for recall
                    Call My.Settings.Save()


                Catch ex As Exception
                    Call TORTERIOMessaging.MessageAdd2("Fehler bei Zaun Vorgaben speichern", ex)

                    ReturnValue = False
                End Try


                Return ReturnValue
            End Function
        End Class

#End Region

    End Class


    Partial Public Class AGDgmCreate01
        Inherits HMapClassBaseAG

#Region "Decl Detail Objects Classes"

        Partial Public Class AGDgmDetail
            Inherits HMapObjects.HMapDGM

            Shared Function startCommand(ByRef HMapObj As HMapObjects.HMapDGM) As Boolean
                ' The last message ID is recorded first, so only messages added during this call
                ' are shown below.
                Dim lastMsgID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.GEN)

                ' Without the DGMV2 module nothing is saved and no command starts. The notice
                ' added here raises the message ID, so it is shown at once.
                If ModuleEnabled_DGMV2 Then
                    saveAsDefaults(HMapObj)
                    Call AppGlobal.HMapCommandStartFromInternal("createDGMbyPoints")
                Else
                    Call TORTERIOMessaging.MessageAdd2("Für die Verwendung von trianguliertem DGM ist Autodesk Civil 3D oder BriscCAD (ab Version 21) erforderlich")
                End If

                'Allfällige Fehlermeldungen sofort anzeigen
                If lastMsgID < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.GEN) Then
                    ' Shows the messages newer than lastMsgID, including any error from
                    ' saveAsDefaults.
                    Call TORTERIOMessaging.MessagesShow(lastMsgID)
                End If

            End Function


            Shared Function saveAsDefaults(ByRef HMapObj As HMapObjects.HMapDGM) As Boolean
                Dim ReturnValue As Boolean = True

                Try
                    Call HMapObjects.HMapDGM.savePropertiesAsDefaults(HMapObj)

                    '===== save settings for recall
                    Call My.Settings.Save()


                Catch ex As Exception
                    Call TORTERIOMessaging.MessageAdd2("Fehler bei Böschung Vorgaben speichern", ex)

                    ReturnValue = False
                End Try


                Return ReturnValue
            End Function


        End Class

#End Region

    End Class

    Partial Public Class AGProfileCreate
        Inherits HMapClassBaseAG

#Region "Decl Detail Objects Classes"

        Partial Public Class AGProfileDetail
            Inherits HMapObjects.HMapProfile

            Shared Function startCommand(ByRef HMapObj As HMapObjects.HMapProfile) As Boolean
                Dim lastMsgID As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.GEN)

                ' Saving comes first, so the command reads the new defaults. A save failure only
                ' adds a message, and the command still starts.
                saveAsDefaults(HMapObj)

                Call AppGlobal.HMapCommandStartFromInternal("createHMapProfile")

                'Allfällige Fehlermeldungen sofort anzeigen
                If lastMsgID < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.GEN) Then
                    Call TORTERIOMessaging.MessagesShow(lastMsgID)
                End If
            End Function


            Shared Function saveAsDefaults(ByRef HMapObj As HMapObjects.HMapProfile) As Boolean
                Dim ReturnValue As Boolean = True

                Try
                    Call HMapObj.savePropertiesAsDefaults()

                    '===== save settings for recall
                    Call My.Settings.Save()

                Catch ex As Exception
                    Call TORTERIOMessaging.MessageAdd2("Fehler bei Böschung Vorgaben speichern", ex)

                    ReturnValue = False
                End Try


                Return ReturnValue
            End Function

        End Class

#End Region

    End Class


    Partial Public Class AGMauer
        Inherits HMapClassBaseAG

#Region "Decl Detail Objects Classes"

        Partial Public Class AGMauerDetail
            Inherits HMapObjects.HMapSigMauer


            Public Class MauerTypeConverter
                Inherits System.ComponentModel.StringConverter

                ''' <summary>
                ''' Both arrays pair by index, so they must keep the same length and order. The keys
                ''' must match the Select Case in startCommand.
                ''' </summary>
                Private pValuesToUse() As String = {"DefByWidth", "DefByBorders"}
                Private pValuesToShow() As String = {"Mittels Breitenangabe", "Mittels 2 Grenzen/Polylinien"}


                Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) _
                    As Boolean
                    'Tell the propertygrid that we use a dropdown list
                    Return True
                End Function


                ''' <summary>
                ''' Exclusive means the grid offers only the listed entries, so ConvertFrom normally
                ''' receives one of the pValuesToShow strings.
                ''' </summary>
                Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) _
                    As Boolean
                    'Tell the propertygrid that it's not allowed to manually edit the textbox
                    Return True
                End Function


                ''' <summary>
                ''' The list holds the keys, not the display texts. The grid passes each key through
                ''' ConvertTo to show it.
                ''' </summary>
                Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) _
                    As System.ComponentModel.TypeConverter.StandardValuesCollection
                    'Tell the propertygrid which values to show in the dropdown list
                    Return New StandardValuesCollection(pValuesToUse)
                End Function


                ''' <summary>
                ''' Turns the display text chosen in the grid back into its key. Text that matches
                ''' no entry falls back to "DefByWidth", so the property never receives an unknown
                ''' key from the grid.
                ''' </summary>
                Public Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object) As Object
                    'Convert from string representation of the value to the value itself
                    Dim ReturnValue As String = "DefByWidth"
                    Dim Found As Boolean = False

                    ' The index found in pValuesToShow is used to read pValuesToUse, which only
                    ' works while both arrays stay aligned.
                    For I As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                        If pValuesToShow(I) = CStr(value) Then
                            ReturnValue = pValuesToUse(I).ToString
                            Found = True
                            Exit For
                        End If
                    Next

                    Return ReturnValue
                End Function


                ''' <summary>
                ''' Turns a stored key into its display text. A key not in pValuesToUse is shown as
                ''' an empty string, for example a value loaded from older settings.
                ''' </summary>
                Public Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext, ByVal culture As System.Globalization.CultureInfo, ByVal value As Object, ByVal destinationType As System.Type) As Object
                    'Convert from the value to a string representation of the value
                    Dim ReturnValue As String = ""
                    Dim Found As Boolean = False

                    For I As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                        If pValuesToUse(I) = value Then
                            ReturnValue = pValuesToShow(I)
                            Found = True
                            Exit For
                        End If
                    Next

                    Return ReturnValue
                End Function

            End Class

        End Class

#End Region

    End Class

End Class
