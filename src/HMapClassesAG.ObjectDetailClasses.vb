' Holds one nested command class for each drawing feature: a block point, slope, stair, fence,
' terrain model, profile and wall. Each class's shared startCommand first stores the edited
' object's properties as defaults through saveAsDefaults and My.Settings. It then calls the
' matching create routine only when HMapCommandCanStart allows it. The stair and wall classes fill
' shared fields from the settings in their shared constructors and write them back only when the
' values changed. The terrain and profile commands show only the messages raised during their own
' run. The wall class also maps its definition mode between display text and internal keys.
Imports Teigha.Geometry
Imports System.Windows.Forms
Imports Teigha.DatabaseServices
Imports TORTERIO.HMap.HMapObjects
Imports Teigha.Colors
Imports TORTERIO.TORTERIOAcadConn

Partial Public Class HMapClassesAG

#Region "AGPunktDetail (Punktdetail für Buccad Struktur)"

    Public Class AGPunkt
        Inherits HMapClassBaseAG

        Public Class AGPunktDetail_selectedObject
            Inherits HMapBlock

            ''' <summary>
            ''' Builds the block file name from the object's BlockName, inserts it on the object's
            ''' layer through AcadInsertSimulate and returns True in every case, even when no insert
            ''' was started.
            ''' </summary>
            Public Shared Function startCommand(ByRef HMapBlockObj As HMapBlock) As Boolean
                Dim ret As Boolean = True
                With HMapBlockObj
                    Dim layerName As String = .LayerName
                    Dim blockName As String = .BlockName
                    ' The check ignores case: "Baum" becomes "Baum.DWG", while "baum.dwg" stays as
                    ' it is and gets no second extension.
                    If ((Not blockName.ToUpper.EndsWith(".DWG"))) Then
                        blockName = blockName & ".DWG"
                    End If
                    ' The CAD window gets focus before the start check, so the simulated insert is
                    ' issued only after focus has moved.
                    TORTERIOAcadConn.TORTERIOAcConn.AcSetFocus()
                    If HMapCommandCanStart() Then
                        AcadInsertSimulate(blockName, False, Nothing, True, layerName)
                    End If

                End With
                Return ret
            End Function


        End Class
    End Class

#End Region


#Region "AGBoeschDetail (selection for: Böschung)"

    Public Class AGBoesch
        Inherits HMapClassBaseAG

        Public Class AGBoeschDetail
            Inherits HMapSigBoesch

            ''' <summary>
            ''' Defaults are saved even when HMapCommandCanStart refuses the command. Return Nothing
            ''' converts to False for a Boolean, whatever happened.
            ''' </summary>
            Public Shared Function startCommand(ByRef HMapObj As HMapSigBoesch) As Boolean
                saveAsDefaults(HMapObj)
                If HMapCommandCanStart() Then createSigBoesch()
                Return Nothing
            End Function

            ''' <summary>
            ''' Hands the object to the shared savePropertiesAsDefaults and then saves the settings.
            ''' Any exception from either step is reported through the messaging tool and gives
            ''' False instead of propagating.
            ''' </summary>
            Public Shared Function saveAsDefaults(ByRef HMapObj As HMapSigBoesch) As Boolean
                Dim ret As Boolean = True
                Try

                    HMapSigBoesch.savePropertiesAsDefaults(HMapObj)
                    My.Settings.Save()

                Catch ex As Exception
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Böschung Vorgaben speichern", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.isall, False, Nothing)
                    ret = False
                End Try
                Return ret
            End Function


        End Class


    End Class
#End Region

#Region "AGTreppeDetail (selection for: Treppe)"

    Public Class AGTreppe
        Inherits HMapClassBaseAG

        Public Class AGTreppeDetail
            Inherits HMapSigTreppe
            ''' <summary>
            ''' Runs once, before the first use of a shared member, so pDist and pType start from
            ''' the stored stair settings.
            ''' </summary>
            Shared Sub New()
                pDist = My.Settings.HMapSig_TreppeDist
                pType = My.Settings.HMapSig_TreppeType
            End Sub

            Public Shared Function startCommand(ByRef HMapObj As HMapSigTreppe) As Boolean
                ' The object's values are copied into the shared fields first, because
                ' saveAsDefaults compares those fields, not the object, against the settings.
                pDist = HMapObj.Dist
                pType = HMapObj.CalcType
                saveAsDefaults(HMapObj)
                If HMapCommandCanStart() Then createSigTreppe()
                Return Nothing
            End Function

            ''' <summary>
            ''' Saves the object's own defaults, then writes each shared stair value to My.Settings
            ''' only when it differs, so an unchanged value causes no extra Save.
            ''' </summary>
            Public Shared Function saveAsDefaults(ByRef HMapObj As HMapSigTreppe) As Boolean
                Dim ret As Boolean = True
                Try

                    HMapSigTreppe.savePropertiesAsDefaults(HMapObj)

                    ' Only a positive distance is kept. For example, 0 or -2.5 leaves the stored
                    ' distance untouched, while 1.5 against a stored 1.0 is written and saved.
                    If pDist > 0 AndAlso pDist <> My.Settings.HMapSig_TreppeDist Then
                        My.Settings.HMapSig_TreppeDist = pDist
                        My.Settings.Save()
                    End If
                    ' The type is saved regardless of the distance check, so Save can run twice in
                    ' one call when both values changed.
                    If pType <> My.Settings.HMapSig_TreppeType Then
                        My.Settings.HMapSig_TreppeType = pType
                        My.Settings.Save()
                    End If

                Catch ex As Exception
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Treppe Vorgaben speichern", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.isall, False, Nothing)
                    ret = False
                End Try
                Return ret
            End Function


        End Class
    End Class

#End Region

#Region "AGZaunDetail (selection for: Zaun)"

    Public Class AGZaun
        Inherits HMapClassBaseAG

        Public Class AGZaunDetail
            Inherits HMapSigZaun

            ''' <summary>
            ''' Saves defaults, then starts exactly one of five fence routines chosen by CalcType.
            ''' Any other CalcType value starts nothing, though the defaults are already saved.
            ''' </summary>
            Public Shared Function startCommand(ByRef HMapObj As HMapSigZaun) As Boolean
                saveAsDefaults(HMapObj)
                Select Case HMapObj.CalcType
                    Case HMapSigZaun.CalcTypeEnum.SeLaenge
                        If HMapCommandCanStart() Then createSigZaun0()
                    Case HMapSigZaun.CalcTypeEnum.AbstandUndTick
                        If HMapCommandCanStart() Then createSigZaun1()
                    Case HMapSigZaun.CalcTypeEnum.AbstandSeitenMaßstab
                        If HMapCommandCanStart() Then createSigZaun2()
                    Case HMapSigZaun.CalcTypeEnum.Abstand
                        If HMapCommandCanStart() Then createSigZaun3()
                    Case HMapSigZaun.CalcTypeEnum.Tick
                        If HMapCommandCanStart() Then createSigZaun4()
                End Select
                Return Nothing
            End Function

            ''' <summary>
            ''' Same pattern as the other saveAsDefaults methods: store the object's properties,
            ''' save the settings, report any failure and return False.
            ''' </summary>
            Public Shared Function saveAsDefaults(ByRef HMapObj As HMapSigZaun) As Boolean
                Dim ret As Boolean = True
                Try

                    HMapSigZaun.savePropertiesAsDefaults(HMapObj)
                    My.Settings.Save()

                Catch ex As Exception
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Zaun Vorgaben speichern", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.isall, False, Nothing)
                    ret = False
                End Try
                Return ret
            End Function


        End Class

    End Class
#End Region

#Region "AGDgmDetail (selection for: DGM Creation)"

    Public Class AGDgmCreate01
        Inherits HMapClassBaseAG

        Public Class AGDgmDetail
            Inherits HMapDGM

            ''' <summary>
            ''' Remembers the newest message ID before running, so that afterwards only the messages
            ''' added by this run are shown.
            ''' </summary>
            Public Shared Function startCommand(ByRef HMapObj As HMapDGM) As Boolean
                ' Example: if the last ID is 41 and the run adds messages 42 and 43, MessagesShow
                ' is called from 41 and lists only those two.
                Dim lastBemID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.isall)
                ' When ModuleEnabled_DGMV2 is False, no defaults are saved and no terrain model is
                ' created. Only an explanatory message is added, which the check below then shows.
                If ModuleEnabled_DGMV2 Then
                    saveAsDefaults(HMapObj)
                    If HMapCommandCanStart() Then createDgmByPoints(HMapObj)
                Else
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Für die Verwendung von trianguliertem DGM ist Autodesk Civil 3D oder BriscCAD (ab Version 21) erforderlich", Nothing, TORTERIOTools.TORTERIOMessaging.MsgTypes.isall, False, Nothing)
                End If
                ' The message list is opened only when at least one new message exists, so a quiet
                ' run shows nothing.
                If lastBemID < TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.isall) Then
                    TORTERIOTools.TORTERIOMessaging.MessagesShow(lastBemID, TORTERIOTools.TORTERIOMessaging.MsgTypes.isall, Nothing, False, False)
                End If
                Return Nothing
            End Function

            ''' <summary>
            ''' Stores the terrain model's properties as defaults and saves the settings. An
            ''' exception is reported and gives False.
            ''' </summary>
            Public Shared Function saveAsDefaults(ByRef HMapObj As HMapDGM) As Boolean
                Dim ret As Boolean = True
                Try

                    HMapDGM.savePropertiesAsDefaults(HMapObj)
                    My.Settings.Save()

                Catch ex As Exception
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Böschung Vorgaben speichern", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.isall, False, Nothing)
                    ret = False
                End Try
                Return ret
            End Function


        End Class


    End Class
#End Region

#Region "AGProfileDetail (selection for: Profile)"

    Public Class AGProfileCreate
        Inherits HMapClassBaseAG

        Public Class AGProfileDetail
            Inherits HMapProfile

            ''' <summary>
            ''' Same message-window pattern as the terrain command, but without a module check:
            ''' defaults are always saved first.
            ''' </summary>
            Public Shared Function startCommand(ByRef HMapObj As HMapProfile) As Boolean
                Dim lastBemID As Long = TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.isall)
                saveAsDefaults(HMapObj)
                If HMapCommandCanStart() Then createHMapProfile()
                If lastBemID < TORTERIOTools.TORTERIOMessaging.MessagesLastID(TORTERIOTools.TORTERIOMessaging.MsgTypes.isall) Then
                    TORTERIOTools.TORTERIOMessaging.MessagesShow(lastBemID, TORTERIOTools.TORTERIOMessaging.MsgTypes.isall, Nothing, False, False)
                End If
                Return Nothing
            End Function

            Public Shared Function saveAsDefaults(ByRef HMapObj As HMapProfile) As Boolean
                Dim ret As Boolean = True
                Try

                    ' Unlike the other classes, the profile stores its defaults through an
                    ' instance method on the passed object.
                    HMapObj.savePropertiesAsDefaults()
                    My.Settings.Save()

                Catch ex As Exception
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Böschung Vorgaben speichern", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.isall, False, Nothing)
                    ret = False
                End Try
                Return ret
            End Function


        End Class


    End Class
#End Region

#Region "AGMauerDetail (Selection for AddIn 'Mauer')"
    Public Class AGMauer
        Inherits HMapClassBaseAG

        Public Class AGMauerDetail
            Inherits HMapSigMauer

            ''' <summary>
            ''' Shadows the base property and reads and writes the shared pMauerDefBy field. A
            ''' change made on any instance is therefore the value startCommand dispatches on.
            ''' </summary>
            <System.ComponentModel.Browsable(True)>
            <System.ComponentModel.DisplayName("Definition durch")>
            <System.ComponentModel.Description("Definition Mauerbreite durch Angabe von Zahl/Breite oder durch 2 Kanten/Polylinien.")>
            <System.ComponentModel.Category("Zusatz-Einstellungen")>
            Shadows Property MauerDefBy As String
                Get
                    Return pMauerDefBy
                End Get
                Set(value As String)
                    pMauerDefBy = value
                End Set
            End Property

            ''' <summary>
            ''' Also backed by a shared field. Through this setter the wall width can only become a
            ''' positive number.
            ''' </summary>
            <System.ComponentModel.Browsable(True)>
            <System.ComponentModel.DisplayName("Mauerbreite")>
            <System.ComponentModel.Description("Breite der Mauer (Abstand für Versetzen).")>
            <System.ComponentModel.Category("Zusatz-Einstellungen")>
            Shadows Property MauerOffsetDist As Double
                Get
                    Return pMauerOffsetDist
                End Get
                Set(value As Double)
                    ' A zero or negative width is rejected with a message box, and the previous
                    ' width stays in place.
                    If value > 0 Then
                        pMauerOffsetDist = value
                    Else
                        MsgBox("Ungültiger Wert für Mauerbreite, Wert muss > 0 sein")
                    End If
                End Set
            End Property


            ''' <summary>
            ''' Seeds the shared width and definition mode from the settings once, before the first
            ''' shared access.
            ''' </summary>
            Shared Sub New()
                pMauerOffsetDist = My.Settings.HMapSig_MauerOffsetDist
                pMauerDefBy = My.Settings.HMapAG_Mauer_DefBy
            End Sub

            ''' <summary>
            ''' Dispatch depends on the shared pMauerDefBy, not on the passed object. "DefByWidth"
            ''' starts the one-edge routine, "DefByBorders" the two-border routine, and any other
            ''' string starts nothing.
            ''' </summary>
            Public Shared Function startCommand(ByRef HMapObj As HMapSigMauer) As Boolean
                saveAsDefaults(HMapObj)
                Select Case pMauerDefBy
                    Case "DefByWidth"
                        If HMapCommandCanStart() Then createSigMauer1K()
                    Case "DefByBorders"
                        If HMapCommandCanStart() Then createSigMauer2K()
                End Select
                Return Nothing
            End Function

            ''' <summary>
            ''' Persists the object's defaults, then writes the shared width and mode to the
            ''' settings only when they differ from the stored values.
            ''' </summary>
            Public Shared Function saveAsDefaults(ByRef HMapObj As HMapSigMauer) As Boolean
                Dim ret As Boolean = True
                Try

                    HMapSigMauer.savePropertiesAsDefaults(HMapObj)

                    ' A non-positive shared width is never written, so the stored width stays
                    ' valid for the shared constructor.
                    If pMauerOffsetDist > 0 AndAlso pMauerOffsetDist <> My.Settings.HMapSig_MauerOffsetDist Then
                        My.Settings.HMapSig_MauerOffsetDist = pMauerOffsetDist
                        My.Settings.Save()
                    End If

                    If pMauerDefBy <> My.Settings.HMapAG_Mauer_DefBy Then
                        My.Settings.HMapAG_Mauer_DefBy = pMauerDefBy
                        My.Settings.Save()
                    End If

                Catch ex As Exception
                    TORTERIOTools.TORTERIOMessaging.MessageAdd2("Fehler bei Mauer Vorgaben speichern", ex, TORTERIOTools.TORTERIOMessaging.MsgTypes.isall, False, Nothing)
                    ret = False
                End Try
                Return ret
            End Function

            ''' <summary>
            ''' Offers an exclusive drop-down of the internal keys and translates between the German
            ''' display texts and those keys by array position.
            ''' </summary>
            Public Class MauerTypeConverter
                Inherits System.ComponentModel.StringConverter


                ''' <summary>
                ''' Both arrays are parallel: entry i of one belongs to entry i of the other, so
                ''' they must keep the same length and order.
                ''' </summary>
                Dim pValuesToShow() As String = {"Mittels Breitenangabe", "Mittels 2 Grenzen/Polylinien"}
                Dim pValuesToUse() As String = {"DefByWidth", "DefByBorders"}
                Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                    Return True ' Indicate that the property supports a standard list of values
                End Function
                Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                    Return True ' Indicate that the list is exclusive and that the user can't enter a new value
                End Function
                ''' <summary>
                ''' The standard values are the internal keys, not the display texts. ConvertTo
                ''' supplies the visible text.
                ''' </summary>
                Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                    ' Indicate the standard values list
                    Dim values As New System.ComponentModel.TypeConverter.StandardValuesCollection(pValuesToUse)
                    Return values
                End Function

                Public Overrides Function ConvertFrom(context As System.ComponentModel.ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object) As Object
                    ' Unmatched input falls back to the first key. "Mittels 2 Grenzen/Polylinien"
                    ' gives "DefByBorders", while any unknown text gives "DefByWidth".
                    Dim ret As String = pValuesToUse(0)
                    Dim found As Boolean = False
                    For Each displayItem As String In pValuesToShow
                        ' Matching is by index i over the shared bounds, so the outer loop only
                        ' repeats the same search until a match sets found.
                        For i As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                            If pValuesToShow(i) = value Then
                                ret = pValuesToUse(i).ToString
                                found = True
                                Exit For
                            End If
                        Next
                        If found Then Exit For
                    Next
                    Return ret
                End Function

                Public Overrides Function ConvertTo(context As System.ComponentModel.ITypeDescriptorContext, culture As System.Globalization.CultureInfo, value As Object, destinationType As Type) As Object
                    ' A value that is not one of the internal keys is converted to an empty string
                    ' rather than to a display text.
                    Dim ret As String = ""
                    Dim found As Boolean = False
                    For i As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                        If pValuesToUse(i) = value Then
                            ret = pValuesToShow(i).ToString
                            found = True
                            Exit For
                        End If
                    Next
                    Return ret
                End Function


            End Class

        End Class

    End Class
#End Region


End Class
