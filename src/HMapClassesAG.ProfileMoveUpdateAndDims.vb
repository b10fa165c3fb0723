' Defines objects that a property grid shows as editable commands in the BricsCAD host, plus the
' enum that tells their constructors where a call came from. Two of them have no settings and hand
' straight off to AppGlobal.moveProfile or AppGlobal.updateProfile. The other two expose a
' dimension style name and a layer name, write them to My.Settings, and then call an AppGlobal
' routine that creates dimensions. The usual order of calls is: the constructor passes a fixed
' command name to the base class, setPropertyGridContent places the object in the grid for
' editing, and startCommand runs the action. Every startCommand records the newest message id
' first and shows messages afterwards only when new ones were added during the run.
Imports Bricscad.ApplicationServices
Imports Bricscad.EditorInput
Imports Teigha.DatabaseServices
Imports Teigha.Geometry
Imports System.ComponentModel
Imports System.Runtime.InteropServices
Imports Teigha.Runtime
Imports Teigha
Imports TORTERIO.TORTERIOTools
Imports System.Windows.Forms



Partial Public Class  HMapClassesAG
    Partial Public Class AGProfileMove
        Inherits HMapClassBaseAG
        ''' <summary>
        ''' The command name is passed to the base constructor as a literal, and calledFrom is
        ''' forwarded unchanged.
        ''' </summary>
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, "AG_PROFILEMOVE", calledFrom)
        End Sub

        ''' <summary>
        ''' This read-only text is the only property the grid has to show, because this command has
        ''' no settings. The attributes set its label, tooltip and category in the grid.
        ''' </summary>
        <DisplayName("Info"), Description("Keine Eigenschaften / Klick auf 'Start / OK' um zu Import-/Export-Palette zu wechseln"), Category("Info")>
        Public ReadOnly Property Info As String
            Get
                Return "Keine Eigenschaften / Klick auf 'Start / OK' um zu Import-/Export-Palette zu wechseln"
            End Get
        End Property

        ''' <summary>
        ''' Runs the profile move. Any exception is caught here and logged, so it never reaches the
        ''' caller. Messages raised during the run are shown once the call returns.
        ''' </summary>
        Public Function startCommand() As Boolean
            Dim blnOK As Boolean
            ' The newest message id is read before any work starts. The check at the end compares
            ' against it, so only a run that produced new messages opens the message display.
            Dim idLastMessage As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)

            Try

                AppGlobal.moveProfile()


            Catch ex As System.Exception
                ' The exception is turned into a message instead of being rethrown. It is
                ' therefore picked up by the comparison below and shown to the user.
                TORTERIOMessaging.MessageAdd2("unbekannter Fehler", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Try
            ' Suppose the id was 17 before the run and is 19 now. The display is then opened with
            ' 17 as its starting id. If nothing was logged, nothing is shown.
            If idLastMessage < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All) Then TORTERIOMessaging.MessagesShow(idLastMessage, TORTERIOMessaging.MsgTypes.All, Nothing, False, False)
            Return blnOK
        End Function
        ''' <summary>
        ''' When updateCommandNameOnly is True, the grid's current selection is left alone and only
        ''' setCommandName runs. When it is False, this object becomes the grid's selected object,
        ''' so its public properties, here only Info, are listed.
        ''' </summary>
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean
            Dim blnOK As Boolean

            If Not updateCommandNameOnly Then
                pPG.SelectedObject = Me
            End If

            setCommandName()

            Return blnOK
        End Function
    End Class
    ''' <summary>
    ''' This class has the same structure as AGProfileMove but calls AppGlobal.updateProfile. It
    ''' also offers a constructor that takes no call source.
    ''' </summary>
    Public Class AGProfileUpdate
        Inherits HMapClassBaseAG
        ''' <summary>
        ''' This constant holds the same text the constructors pass to the base class as a literal.
        ''' </summary>
        Private Const thisCommandName As String = "AG_PROFILEUPDATE"

        ''' <summary>
        ''' This overload uses the base constructor that takes no ValueSource argument.
        ''' </summary>
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, "AG_PROFILEUPDATE")
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, "AG_PROFILEUPDATE", calledFrom)
        End Sub

        <DisplayName("Info"), Description("Keine Eigenschaften / Klick auf 'Start / OK' um zu Import-/Export-Palette zu wechseln"), Category("Info")>
        Public ReadOnly Property Info As String
            Get
                Return "Keine Eigenschaften / Klick auf 'Start / OK' um zu Import-/Export-Palette zu wechseln"
            End Get
        End Property

        Public Function startCommand() As Boolean
            Dim blnOK As Boolean
            Dim idLastMessage As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)

            Try
                ' Failures are logged by the Catch below and shown through the message-id check,
                ' the same way as in AGProfileMove.
                AppGlobal.updateProfile()
            Catch ex As System.Exception
                TORTERIOMessaging.MessageAdd2("unbekannter Fehler", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Try
            If idLastMessage < TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All) Then TORTERIOMessaging.MessagesShow(idLastMessage, TORTERIOMessaging.MsgTypes.All, Nothing, False, False)
            Return blnOK
        End Function
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean
            Dim blnOK As Boolean

            If Not updateCommandNameOnly Then
                pPG.SelectedObject = Me
            End If

            setCommandName()

            Return blnOK
        End Function

    End Class
    ''' <summary>
    ''' Command object for AppGlobal.createBemSperrmass. The user can set a dimension style and
    ''' layer name, and both are saved as defaults before each run.
    ''' </summary>
    Public Class AGDimCreate01
        Inherits HMapClassBaseAG
        Private Const thisCommandName As String = "AG_BEMASSUNG_PKT"
        ''' <summary>
        ''' These fields back DimLayer and DimStyle. An empty string is stored when the user clears
        ''' a field in the grid.
        ''' </summary>
        Private pDimLayerName As String
        Private pDimStyleName As String

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, "AG_BEMASSUNG_PKT")
            ' Both fields are loaded from the same setting keys that saveAsDefaults writes. A new
            ' instance therefore starts with the last values saved by either dimension command,
            ' because AGDimCreate02 uses the same keys.
            pDimLayerName = My.Settings.HMapDim_Layer
            pDimStyleName = My.Settings.HMapDim_StyleNameSperrmass
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, "AG_BEMASSUNG_PKT", calledFrom)
            pDimLayerName = My.Settings.HMapDim_Layer
            pDimStyleName = My.Settings.HMapDim_StyleNameSperrmass
        End Sub

        <DisplayName("Bem-Stil"), Description("Bemaßungsstil (Leer wenn aktueller Bemassungsstil verwendet werden soll)"), Category("Bemaßungseinstellungn")>
        Public Property DimStyle() As String
            Get
                Return pDimStyleName
            End Get
            Set(ByVal value As String)
                ' The input is trimmed first, so "  Norm  " is stored as "Norm". A Nothing value
                ' would raise a NullReferenceException at Trim.
                Dim nvalue As String = value.Trim

                ' Blank or whitespace-only input always sets the stored name to an empty string
                ' and skips the character check.
                If String.IsNullOrEmpty(nvalue) Then
                    If Not pDimStyleName = nvalue.Trim Then pDimStyleName = nvalue.Trim
                    Exit Property
                End If
                ' A name that contains any listed character is rejected with a message box, and
                ' the previous value is kept. For example, "A/B" leaves the old name in place,
                ' while "Norm 1" is accepted.
                If nvalue.IndexOfAny("\/|:;""'=*?<>".ToCharArray) < 0 Then
                    If Not pDimStyleName = nvalue Then pDimStyleName = nvalue
                Else
                    MsgBox("Ungültige Zeichen in Bemaßungsstilname (ungültig: \/|:;""'=*?<>)")
                End If
            End Set
        End Property
        <DisplayName("Layer"), Description("Bemaßung - Layername (Leer wenn aktueller Layer verwendet werden soll)"), Category("Bemaßungseinstellungn")>
        Public Property DimLayer() As String
            Get
                Return pDimLayerName
            End Get
            Set(ByVal value As String)
                Dim nvalue As String = value.Trim

                ' This follows the same rule as DimStyle: blank input clears the layer name to an
                ' empty string.
                If String.IsNullOrEmpty(nvalue) Then
                    If Not pDimLayerName = nvalue.Trim Then pDimLayerName = nvalue.Trim
                    Exit Property
                End If
                ' Layer names containing any of the listed characters are refused, and the earlier
                ' name stays unchanged.
                If nvalue.IndexOfAny("\/|:;""'=*?<>".ToCharArray) < 0 Then
                    If Not pDimLayerName = nvalue Then pDimLayerName = nvalue
                Else
                    MsgBox("Ungültige Zeichen in Layername (ungültig: \/|:;""'=*?<>)")
                End If
            End Set
        End Property
        ''' <summary>
        ''' Saves the current style and layer as defaults, then calls AppGlobal.createBemSperrmass.
        ''' Exceptions are logged rather than rethrown. The Finally block disposes a transaction and
        ''' a document lock if either is set.
        ''' </summary>
        Public Function startCommand() As Boolean
            Dim blnOK As Boolean
            Dim idLastMessage As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)
            Dim curDoc As Document = Nothing
            Dim docLock As DocumentLock = Nothing
            Dim existingTransaction As Transaction = Nothing
            Dim transactionAlreadySet As Boolean = True
            Try
                ' The defaults are written before creation starts. The entered values are
                ' therefore kept even if createBemSperrmass throws.
                saveAsDefaults()
                AppGlobal.createBemSperrmass()

            Catch ex As System.Exception
                TORTERIOMessaging.MessageAdd2("Unbekannter Fehler aufgetreten:", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)

            Finally
                ' Cleanup disposes the transaction before the document lock, and each reference is
                ' set back to Nothing after it is disposed.
                If existingTransaction IsNot Nothing Then
                    existingTransaction.Dispose()
                    existingTransaction = Nothing
                End If
                If docLock IsNot Nothing Then
                    docLock.Dispose()
                    docLock = Nothing
                End If
            End Try

            Return blnOK
        End Function

        ''' <summary>
        ''' Copies both fields into My.Settings and persists them with Save. A failure is logged
        ''' rather than rethrown, so startCommand still goes on to the creation call.
        ''' </summary>
        Function saveAsDefaults() As Boolean
            Dim blnOK As Boolean
            Dim blnSaved As Boolean = False

            Try
                My.Settings.HMapDim_StyleNameSperrmass = pDimStyleName
                My.Settings.HMapDim_Layer = pDimLayerName
                My.Settings.Save()
            Catch ex As System.Exception
                TORTERIOMessaging.MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Try
            Return blnOK
        End Function
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean
            Dim blnOK As Boolean

            If Not updateCommandNameOnly Then
                pPG.SelectedObject = Me
            End If

            setCommandName()

            Return blnOK
        End Function

    End Class
    ''' <summary>
    ''' This class matches AGDimCreate01 except that startCommand calls
    ''' AppGlobal.createBemSperrmassOnCurve. It reads and writes the same two settings, so values
    ''' saved here appear in AGDimCreate01's next instance and the reverse.
    ''' </summary>
    Public Class AGDimCreate02
        Inherits HMapClassBaseAG
        Private Const thisCommandName As String = "AG_BEMASSUNG_PLINE"
        Private pDimLayerName As String
        Private pDimStyleName As String

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, "AG_BEMASSUNG_PLINE")
            pDimLayerName = My.Settings.HMapDim_Layer
            pDimStyleName = My.Settings.HMapDim_StyleNameSperrmass
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, "AG_BEMASSUNG_PLINE", calledFrom)
            pDimLayerName = My.Settings.HMapDim_Layer
            pDimStyleName = My.Settings.HMapDim_StyleNameSperrmass
        End Sub

        <DisplayName("Bem-Stil"), Description("Bemaßungsstil (Leer wenn aktueller Bemassungsstil verwendet werden soll)"), Category("Bemaßungseinstellungn")>
        Public Property DimStyle() As String
            Get
                Return pDimStyleName
            End Get
            Set(ByVal value As String)
                ' The input is trimmed, and blank input clears the style name, the same way as in
                ' AGDimCreate01.
                Dim nvalue As String = value.Trim

                If String.IsNullOrEmpty(nvalue) Then
                    If Not pDimStyleName = nvalue.Trim Then pDimStyleName = nvalue.Trim
                    Exit Property
                End If
                ' Names containing a listed character bring up a message box and leave the stored
                ' style unchanged.
                If nvalue.IndexOfAny("\/|:;""'=*?<>".ToCharArray) < 0 Then
                    If Not pDimStyleName = nvalue Then pDimStyleName = nvalue
                Else
                    MsgBox("Ungültige Zeichen in Bemaßungsstilname (ungültig: \/|:;""'=*?<>)")
                End If
            End Set
        End Property
        <DisplayName("Layer"), Description("Bemaßung - Layername (Leer wenn aktueller Layer verwendet werden soll)"), Category("Bemaßungseinstellungn")>
        Public Property DimLayer() As String
            Get
                Return pDimLayerName
            End Get
            Set(ByVal value As String)
                Dim nvalue As String = value.Trim

                If String.IsNullOrEmpty(nvalue) Then
                    If Not pDimLayerName = nvalue.Trim Then pDimLayerName = nvalue.Trim
                    Exit Property
                End If
                ' The layer name is validated against the same character set, so rejected input
                ' keeps the previous layer name.
                If nvalue.IndexOfAny("\/|:;""'=*?<>".ToCharArray) < 0 Then
                    If Not pDimLayerName = nvalue Then pDimLayerName = nvalue
                Else
                    MsgBox("Ungültige Zeichen in Layername (ungültig: \/|:;""'=*?<>)")
                End If
            End Set
        End Property
        Public Function startCommand() As Boolean
            Dim blnOK As Boolean
            Dim idLastMessage As Long = TORTERIOMessaging.MessagesLastID(TORTERIOMessaging.MsgTypes.All)
            Dim curDoc As Document = Nothing
            Dim docLock As DocumentLock = Nothing
            Dim existingTransaction As Transaction = Nothing
            Dim transactionAlreadySet As Boolean = True
            Try
                saveAsDefaults()
                ' The defaults have already been saved at this point, so a failure in the
                ' curve-based creation does not lose the entered settings.
                AppGlobal.createBemSperrmassOnCurve()

            Catch ex As System.Exception
                TORTERIOMessaging.MessageAdd2("Unbekannter Fehler aufgetreten:", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)

            Finally
                If existingTransaction IsNot Nothing Then
                    existingTransaction.Dispose()
                    existingTransaction = Nothing
                End If
                If docLock IsNot Nothing Then
                    docLock.Dispose()
                    docLock = Nothing
                End If
            End Try

            Return blnOK
        End Function

        ''' <summary>
        ''' Writes the same setting keys as AGDimCreate01.saveAsDefaults. Errors become messages and
        ''' are not rethrown.
        ''' </summary>
        Function saveAsDefaults() As Boolean
            Dim blnOK As Boolean
            Dim blnSaved As Boolean = False

            Try
                My.Settings.HMapDim_StyleNameSperrmass = pDimStyleName
                My.Settings.HMapDim_Layer = pDimLayerName
                My.Settings.Save()
            Catch ex As System.Exception
                TORTERIOMessaging.MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex, TORTERIOMessaging.MsgTypes.All, False, Nothing)
            End Try
            Return blnOK
        End Function
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean, Optional ByVal NewBlockName As String = "") As Boolean
            Dim blnOK As Boolean

            If Not updateCommandNameOnly Then
                pPG.SelectedObject = Me
            End If

            setCommandName()

            Return blnOK
        End Function

    End Class

    ''' <summary>
    ''' The constructors that take a source pass this value on to the base class. The value unknown
    ''' is -1, which keeps it distinct from the two named sources, 0 and 1.
    ''' </summary>
    Public Enum ValueSource
        FromMenu = 0
        FromSelectedObject = 1
        unknown = -1
    End Enum
End Class
