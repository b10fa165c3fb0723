' Defines the objects that a PropertyGrid edits before a CAD command runs, and the reflection that
' finds and starts those commands. Each concrete nested class derives from HMapClassBaseAG, which
' holds the grid, a caption TextBox and a command name. setPropertyGridContent puts either the
' command object itself or a nested detail object into the grid. startCommandGlobal later takes
' the grid's selected object, finds a matching public startCommand by reflection, invokes it and
' then sends a command prompt. getObjectCommandNames builds a map from type full names to command
' names by creating default instances of the nested classes.
Option Explicit On

Imports System.ComponentModel

Imports Bricscad.ApplicationServices
Imports Teigha.Geometry

Imports TORTERIO.TORTERIOTools.TORTERIOMessaging

Partial Public Class HMapClassesAG
    ''' <summary>
    ''' Marker for "no command". The parameterless base constructor assigns it, and
    ''' getObjectCommandNames does not map a class whose name equals it.
    ''' </summary>
    Private Const CommandNameNull As String = "---"

    ''' <summary>
    ''' Method name that startCommandGlobal looks up by reflection. Command classes must expose a
    ''' public method with exactly this name to be startable from the grid.
    ''' </summary>
    Private Const FunctionName_StartCommand As String = "startCommand"

    ''' <summary>
    ''' Walks every nested type of HMapClassesAG that has a property named CommandName, in any
    ''' letter case, and creates a default instance to read its value. It maps the type's full name
    ''' to that value and also gives the same value to some of the type's own nested types. When a
    ''' key is already present, the first value added is kept.
    ''' </summary>
    Public Shared Function getObjectCommandNames() As Dictionary(Of String, String)
        getObjectCommandNames = New Dictionary(Of String, String)()
        Dim UseAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetAssembly(GetType(HMapClassesAG.HMapClassBaseAG))
        For Each ObjType As Type In GetType(HMapClassesAG).GetNestedTypes()

            If ObjType.IsAbstract = False Then ' Klasse ist nicht abstract / könnte also verwendet werden
                For Each PInfo As Reflection.PropertyInfo In ObjType.GetProperties()
                    If PInfo.Name.ToUpper() = "COMMANDNAME" Then ' Properties-Objekt verwendet also TORTERIORegUpdateStates
                        ' Versuch ein Objekt zu erzeugen, welches ein Property "CommandName" enthält, anhand dessen
                        ' kann dann der Default-Wert von "CommandName" ermittelt und verwendet werden
                        Dim DefObject As Object
                        Dim CommandName As String
                        ' CreateInstance uses the type's public parameterless constructor. The
                        ' value read back is therefore whatever that constructor leaves in
                        ' CommandName.
                        DefObject = UseAssembly.CreateInstance(ObjType.FullName)
                        CommandName = DefObject.GetType().GetProperty("CommandName").GetValue(DefObject).ToString()

                        If String.IsNullOrEmpty(CommandName) = False Then
                            ' A class whose name is the "---" marker is not added itself. Its
                            ' nested types are still processed below and receive "---" as their
                            ' value.
                            If CommandName <> CommandNameNull Then
                                If getObjectCommandNames.ContainsKey(ObjType.FullName) = False Then getObjectCommandNames.Add(ObjType.FullName, CommandName)
                            End If
                            ' Hier gibt es ggf. noch NestedObjects in denen auch ein Friendlyname gespeichert wird
                            For Each NestedObjType As Type In ObjType.GetNestedTypes()
                                ' Der Nested-Type kann ein Property-Type enthalten, auf welchen näher zu definieren ist (zB. ISHREgUpdateStates)
                                Dim BaseType As Type = NestedObjType.BaseType
                                ' A nested class whose direct base is Object has a grandparent of
                                ' Nothing, so this branch takes it. A plain settings class such as
                                ' AGPunktDetail_Menu fits this case.
                                If BaseType.BaseType Is Nothing Then
                                    If getObjectCommandNames.ContainsKey(NestedObjType.FullName) = False Then getObjectCommandNames.Add(NestedObjType.FullName, CommandName)
                                ElseIf BaseType.BaseType Is GetType(HMapObjects.HMapObjectBase) Then
                                    ' When the nested type's base derives directly from
                                    ' HMapObjectBase, the nested type and that intermediate base
                                    ' class both get the command name.
                                    If getObjectCommandNames.ContainsKey(NestedObjType.FullName) = False Then getObjectCommandNames.Add(NestedObjType.FullName, CommandName)
                                    If getObjectCommandNames.ContainsKey(BaseType.FullName) = False Then getObjectCommandNames.Add(BaseType.FullName, CommandName)
                                Else
                                    ' Nested types with any other inheritance shape get no entry
                                    ' in the map.
                                    Debug.Print("XXX")
                                End If
                            Next
                            ' Property kann nur einmalig auftreten
                            Exit For
                        End If
                    End If
                Next
            End If
        Next
        ' Callers get Nothing instead of an empty dictionary when no command name was found, so
        ' they must check for Nothing before use.
        If getObjectCommandNames.Count <= 0 Then getObjectCommandNames = Nothing
    End Function

    ''' <summary>
    ''' Shared state and grid plumbing for all command classes. Subclasses supply
    ''' setPropertyGridContent and usually a public startCommand method that startCommandGlobal can
    ''' find.
    ''' </summary>
    Public MustInherit Class HMapClassBaseAG
        ' PG-Referenz und Kommando-Übernahme ist notwendig (auch im Zuge einer OPEN-FILE-FUNKTION) - sonst kann CAD
        ' ohne Kommando nicht gestartet werden
        Friend pCalledFromMenu As Boolean = False
        ''' <summary>
        ''' The two flags are set only by the four-argument constructor and can never both be True.
        ''' With the other constructors both stay False.
        ''' </summary>
        Friend pCalledFromSelectedObject As Boolean = False

        ''' <summary>
        ''' Shown after the TextBox's Tag by setCommandName.
        ''' </summary>
        Friend pCommandName As String = ""
        Friend pPG As PropertyGrid = Nothing
        Friend pTXT As TextBox

        ''' <summary>
        ''' Puts this command's editable object into pPG unless updateCommandNameOnly is True, then
        ''' refreshes the caption. NewBlockName is optional and only some subclasses use it.
        ''' </summary>
        Public MustOverride Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean,
                                  Optional ByVal NewBlockName As String = "") As Boolean
        ''' <summary>
        ''' Builds the caption as Tag, a space and the command name. For example, a Tag of "Befehl:"
        ''' with AG_DWGINIT gives "Befehl: AG_DWGINIT". The Tag must be set, because ToString is
        ''' called on it.
        ''' </summary>
        Public Sub setCommandName()
            If pTXT IsNot Nothing Then
                pTXT.Text = pTXT.Tag.ToString() & " " & pCommandName
            End If
        End Sub

        ''' <summary>
        ''' Leaves pPG and pTXT empty and marks the object with the "---" name. This is the
        ''' constructor that reflection-based creation reaches.
        ''' </summary>
        Public Sub New()
            pCommandName = HMapClassesAG.CommandNameNull
        End Sub
        ''' <summary>
        ''' Stores the grid and TextBox references for later use by setPropertyGridContent, then
        ''' writes the caption right away.
        ''' </summary>
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal CommandName As String)
            pPG = PG
            pTXT = TxtBox
            pCommandName = CommandName
            setCommandName()
        End Sub

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal CommandName As String,
                       ByVal calledFrom As ValueSource)
            pPG = PG
            pTXT = TxtBox
            pCommandName = CommandName
            setCommandName()
            ' Converts the origin of the call into the two flags. A ValueSource other than
            ' FromMenu or FromSelectedObject leaves both flags False.
            pCalledFromMenu = (calledFrom = ValueSource.FromMenu)
            pCalledFromSelectedObject = (calledFrom = ValueSource.FromSelectedObject)
        End Sub

        ''' <summary>
        ''' Starts the command that belongs to the object currently shown in the grid, without
        ''' knowing its class at compile time. Types are matched by exact equality, not by
        ''' inheritance. Only the first selected object is used, and nothing happens when the grid
        ''' is empty.
        ''' </summary>
        Public Shared Sub startCommandGlobal(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            If PG.SelectedObject Is Nothing = False Then
                Dim ObjUsed As Object
                ObjUsed = PG.SelectedObjects(0)

                Dim UseAssembly As System.Reflection.Assembly = System.Reflection.Assembly.GetAssembly(GetType(HMapClassesAG.HMapClassBaseAG))
                ' Hier ein Konstrukt zum Aufruf der Funktion "startCommand()" ohne Kenntnis der Modul / Klassen-Typen 

                For Each ObjType As Type In GetType(HMapClassesAG).GetNestedTypes()
                    ' The enum test skips nested enums that are declared in the partial class. The
                    ' test just below also skips the base class by name.
                    If ObjType.IsAbstract = False And ObjType.IsEnum = False Then ' Klasse ist nicht abstract / könnte also verwendet werden
                        If ObjType.Equals(GetType(HMapClassesAG.HMapClassBaseAG)) Then
                            ' Nicht die Basisklasse verwenden
                        Else
                            ' The command class itself has startCommand. It is invoked only when
                            ' the selected object is exactly that class, and then the outer search
                            ' stops.
                            If ObjType.GetMethod(FunctionName_StartCommand) IsNot Nothing Then
                                ' "startCommand" steht hier schon am Type und kann verwendet werden
                                If ObjUsed.GetType().Equals(ObjType) Then
                                    ' No arguments are passed, so the method found here must be a
                                    ' parameterless instance method such as
                                    ' AGInitDwg.startCommand.
                                    ObjType.GetMethod(FunctionName_StartCommand).Invoke(ObjUsed, Nothing)
                                    Exit For
                                End If
                            Else
                                ' The command class has no startCommand of its own, so its nested
                                ' detail classes are searched. For example, AGPunkt places an
                                ' AGPunktDetail_Menu in the grid, and that nested class has a
                                ' Shared startCommand.
                                If ObjType.GetNestedTypes().Length > 0 Then
                                    For Each ChldType As Type In ObjType.GetNestedTypes()
                                        If ChldType.GetMethod(FunctionName_StartCommand) IsNot Nothing Then
                                            If ObjUsed.GetType().Equals(ChldType) Then
                                                ' The selected object is passed as the single
                                                ' argument, which fits the Shared
                                                ' startCommand(HMapObj) signature; the target
                                                ' argument is ignored for Shared methods. Exit For
                                                ' leaves only this inner loop, so the outer type
                                                ' loop keeps running.
                                                ChldType.GetMethod(FunctionName_StartCommand).Invoke(ObjUsed, New Object() {ObjUsed})
                                                Exit For
                                            ElseIf ObjUsed.GetType().Equals(ChldType.BaseType) Then
                                                ' This also matches when the selected object is
                                                ' exactly the direct base class of the nested type
                                                ' that declares startCommand.
                                                ChldType.GetMethod(FunctionName_StartCommand).Invoke(ObjUsed, New Object() {ObjUsed})
                                                Exit For
                                            End If
                                        End If
                                    Next
                                End If
                            End If
                        End If
                    End If
                Next

                ' Runs after the search whether or not any startCommand was found.
                TORTERIOAcadConn.TORTERIOAcConn.AcSendCommandPrompt()

            End If
        End Sub


        ''' <summary>
        ''' Grid editor for choosing an existing .xlsx file. The dialog refuses names of files that
        ''' do not exist and allows only one selection.
        ''' </summary>
        Public Class FileSelectTypeEditor_XLSX_OPEN
            Inherits System.Windows.Forms.Design.FileNameEditor
            Protected Overrides Sub InitializeDialog(ByVal openFileDialog As System.Windows.Forms.OpenFileDialog)
                MyBase.InitializeDialog(openFileDialog)
                openFileDialog.Filter = "Excel Datei|*.xlsx"
                openFileDialog.CheckFileExists = True
                openFileDialog.Multiselect = False
            End Sub
        End Class
        ''' <summary>
        ''' Grid editor for naming an .xlsx file that may not exist yet. Only its folder has to
        ''' exist.
        ''' </summary>
        Public Class FileSelectTypeEditor_XLSX_CREATE
            Inherits System.Windows.Forms.Design.FileNameEditor
            Protected Overrides Sub InitializeDialog(ByVal openFileDialog As System.Windows.Forms.OpenFileDialog)
                MyBase.InitializeDialog(openFileDialog)
                openFileDialog.Filter = "Excel Datei|*.xlsx"
                openFileDialog.CheckPathExists = True
                openFileDialog.CheckFileExists = False
                openFileDialog.Multiselect = False
            End Sub
        End Class

    End Class

    ''' <summary>
    ''' Drawing-setup command AG_DWGINIT. The grid edits the scale and two global block settings,
    ''' and startCommand applies the scale to all points and Divs in the drawing.
    ''' </summary>
    Public Class AGInitDwg
        Inherits HMapClassBaseAG

        Private Const thisCommandName As String = "AG_DWGINIT"

        ''' <summary>
        ''' Every field is initialised when the object is constructed. The scale comes from
        ''' AppGlobal and the other fields from user settings, so a new instance always starts from
        ''' the current values.
        ''' </summary>
        Private pDwgDrawingScale As Double = AppGlobal.getDwgScale
        Private pDwgDrawingOrientation As Double = My.Settings.HMapAG_DEFAULTS_DwgDrawingOrientation
        Private pDwgDrawingGDDFile As String = My.Settings.HMapAG_DEFAULTS_DwgDrawingGDDFile
        Private pDwgDrawingBDDFile As String = My.Settings.HMapAG_DEFAULTS_DwgDrawingBDDFile

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
        End Sub
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
        End Sub

#Region "Property-Funktionen"
        ''' <summary>
        ''' ScaleNameConverter shows this value as a ratio such as "1:500" and limits input to its
        ''' fixed list.
        ''' </summary>
        <DisplayName("Maßstab"),
        Description("Maßstab für die aktuelle DWG festlegen"),
         CategoryAttribute("DWG-Einstellungen"),
         TypeConverterAttribute(GetType(ScaleNameConverter))>
        Public Property DwgDrawingScale As Double
            Get
                Return pDwgDrawingScale
            End Get
            Set(value As Double)
                ' Zero and negative values are rejected with a message, and the previous scale is
                ' kept.
                If value <= 0 Then
                    MsgBox("Wert für 'Maßstab' muss > 0 sein")
                Else
                    If pDwgDrawingScale <> value Then
                        pDwgDrawingScale = value
                    End If
                End If
            End Set
        End Property
        ' brauchen wir aktuell nicht
        <Browsable(False),
        DisplayName("Orientierung"),
        Description("Systemorientierung (not used)"),
         CategoryAttribute("Zeichnungseinstellungen")>
        Public Property DwgDrawingRotation As Double
            Get
                ' No range check is applied. saveAsDefaults persists this value even though the
                ' grid does not show the property.
                Return pDwgDrawingOrientation
            End Get
            Set(value As Double)
                pDwgDrawingOrientation = value
            End Set
        End Property

        ' brauchen wir aktuell nicht
        <Browsable(False),
        DisplayName("GDD-Datei"),
        Description("GDD-Datei (not used)"),
         CategoryAttribute("Zeichnungseinstellungen")>
        Public Property DwgDrawingGDDFile As String
            Get
                Return pDwgDrawingGDDFile
            End Get
            Set(value As String)
                ' A path that does not exist is rejected with a message and the old path is kept.
                ' The same rule applies to the BDD file below.
                If My.Computer.FileSystem.FileExists(value) Then
                    pDwgDrawingGDDFile = value
                Else
                    MsgBox("Wert für 'GDD-Datei' ungültig, Datei existiert nicht")
                End If
            End Set
        End Property

        ' brauchen wir aktuell nicht
        <Browsable(False),
        DisplayName("BDD-Datei"),
        Description("BDD-Datei (not used)"),
         CategoryAttribute("Zeichnungseinstellungen")>
        Public Property DwgDrawingBDDFile As String
            Get
                Return pDwgDrawingBDDFile
            End Get
            Set(value As String)
                If My.Computer.FileSystem.FileExists(value) Then
                    pDwgDrawingBDDFile = value
                Else
                    MsgBox("Wert für 'BDD-Datei' ungültig, Datei existiert nicht")
                End If
            End Set
        End Property

        <DisplayName("Blöcke auf Z=0 einsetzen"),
        Description("Vermessungpunktblöcke sollten in CAD auf Z=0 gesetzt werden (und nicht den definierten Höhenwert als Einfügepunkt-Z annehmen)"),
         CategoryAttribute("Grundeinstellungen")>
        Public Property Point_Zto0 As Boolean
            Get
                ' There is no backing field. The property reads and writes the user setting
                ' directly, so every instance sees the same value.
                Return My.Settings.AppForm_Point_Zto0
            End Get
            Set(value As Boolean)
                ' Saved immediately, so the change persists even if startCommand never runs.
                My.Settings.AppForm_Point_Zto0 = value
                My.Settings.Save()
            End Set
        End Property

        <DisplayName("Blöcke Winkel ausgerichtet an Display"),
        Description("Blockeinfügedrehung an Display ausrichten (nicht an BKS)"),
         CategoryAttribute("Grundeinstellungen")>
        Public Property Point_RotateToView As Boolean
            Get
                Return My.Settings.AppForm_Point_RotateToView
            End Get
            Set(value As Boolean)
                My.Settings.AppForm_Point_RotateToView = value
                My.Settings.Save()
            End Set
        End Property
#End Region

        Public Function startCommand() As Boolean
            ' Runs only while a document is open and the editor is quiescent, that is, while no
            ' CAD command is active. The scale is passed to the main UI combo as text with commas
            ' replaced by semicolons; for example, a culture-formatted "0,5" becomes "0;5".
            If AcadDocHandler.AcadDoc Is Nothing = False AndAlso AcadDocHandler.AcadDocED.IsQuiescent = True Then
                ' Maßstab in allen Divs und Punkten quer über Zeichnung updaten
                HMapLoad.HMapMainUI.setScaleComboActiveItem(pDwgDrawingScale.ToString().Replace(",", ";"), False)
                AppGlobal.rescalePointsAndDiv()
                AppGlobal.updateSig2()
                ' als neue Vorgabe speichern
                saveAsDefaults()
            Else
                MsgBox("AutoCAD-Befehl ist aktiv, Funktion abgebrochen.")
            End If
        End Function

        ''' <summary>
        ''' Stores orientation and the GDD and BDD paths as new defaults. The scale is not written
        ''' here. A failure is reported through MessageAdd2 and is not thrown.
        ''' </summary>
        Public Function saveAsDefaults() As Boolean
            Dim ErrCode As Boolean = False
            Try
                My.Settings.HMapAG_DEFAULTS_DwgDrawingOrientation = pDwgDrawingOrientation
                My.Settings.HMapAG_DEFAULTS_DwgDrawingGDDFile = pDwgDrawingGDDFile
                My.Settings.HMapAG_DEFAULTS_DwgDrawingBDDFile = pDwgDrawingBDDFile

                My.Settings.Save()
            Catch ex As Exception
                MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex, MsgTypes.All, False, Nothing)
            End Try
        End Function

        ''' <summary>
        ''' Shows this object itself in the grid, since its properties are the command's parameters.
        ''' </summary>
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean,
                                Optional ByVal NewBlockName As String = "") As Boolean

            If updateCommandNameOnly = False Then
                pPG.SelectedObject = Me
            End If
            setCommandName()

        End Function

        ''' <summary>
        ''' Drop-down converter between scale factors and ratio labels. Only the listed values can
        ''' be chosen.
        ''' </summary>
        Public Class ScaleNameConverter
            Inherits StringConverter
            ''' <summary>
            ''' The two arrays are parallel: the same index holds a factor and its label, for
            ''' example index 4 holds 100.0 and "1:100". Both must keep the same length and order.
            ''' </summary>
            Private pValuesToUse As Double() = {10.0, 20.0, 25.0, 50.0, 100.0, 200.0, 250.0, 500.0, 1000.0, 2000.0, 2500.0, 5000.0, 10000.0, 20000.0, 25000.0, 50000.0, 100000.0}
            Private pValuesToShow As String() = {"1:10", "1:20", "1:25", "1:50", "1:100", "1:200", "1:250", "1:500", "1:1000", "1:2000", "1:2500", "1:5000", "1:10000", "1:20000", "1:25000", "1:50000", "1:100000"}
            Private pColl As Collection

            Public Sub New()
                MyBase.New()

            End Sub

            Public Overrides Function GetStandardValuesSupported(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                Return True
            End Function
            Public Overrides Function GetStandardValuesExclusive(ByVal context As System.ComponentModel.ITypeDescriptorContext) As Boolean
                ' Exclusive standard values make the grid offer a list only, with no free-text
                ' entry.
                Return True
            End Function

            Public Overrides Function GetStandardValues(ByVal context As System.ComponentModel.ITypeDescriptorContext) As System.ComponentModel.TypeConverter.StandardValuesCollection
                ' The list holds the Double factors. The grid shows each one through ConvertTo.
                Return New TypeConverter.StandardValuesCollection(pValuesToUse)
            End Function

            Public Overloads Overrides Function ConvertFrom(ByVal context As System.ComponentModel.ITypeDescriptorContext,
                                                             ByVal culture As System.Globalization.CultureInfo,
                                                             ByVal value As Object) As Object
                ' "value" enthält den angezeigten Namen, diesen gilt es in einen Double umzuwandeln
                Dim RetDbl As Double = 1000.0
                Dim FoundAssByte As Boolean = False
                ' Finds the label by text and returns the factor at the same index. For example,
                ' "1:250" matches index 6 and gives 250.0.
                For idx As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                    If pValuesToShow(idx) = CStr(value) Then
                        RetDbl = pValuesToUse(idx)
                        FoundAssByte = True
                        Exit For
                    End If
                Next
                ' Text that matches no label falls back to 1000.0, which means a scale of 1:1000.
                Return RetDbl
            End Function

            Public Overloads Overrides Function ConvertTo(ByVal context As System.ComponentModel.ITypeDescriptorContext,
                                                           ByVal culture As System.Globalization.CultureInfo,
                                                           ByVal value As Object, ByVal destinationType As System.Type) As Object
                Dim sReturn As String = ""
                Dim FoundAssByte As Boolean = False
                For idx As Integer = pValuesToUse.GetLowerBound(0) To pValuesToUse.GetUpperBound(0)
                    ' Needs an exact numeric match. The destination type is not checked.
                    If pValuesToUse(idx) = value Then
                        sReturn = pValuesToShow(idx)
                        FoundAssByte = True
                        Exit For
                    End If
                Next
                ' A factor that is not in the list, such as 300.0, is shown as an empty string.
                Return sReturn
            End Function

        End Class

    End Class

    ''' <summary>
    ''' Command AG_PROGINFO. It has no parameters and only shows the About dialog.
    ''' </summary>
    Public Class AGAbout
        Inherits HMapClassBaseAG

        Private Const thisCommandName As String = "AG_PROGINFO"

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
        End Sub
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
        End Sub


#Region "Property-Funktionen"
        <DisplayName("Info"), Description("Keine Eigenschaften / Klick auf 'Start / OK'"),
         CategoryAttribute("Info")>
        Public ReadOnly Property Info As String
            Get
                ' A fixed hint text, so the grid has something to show for a command without
                ' settings.
                Return "Keine Eigenschaften / Klick auf 'Start / OK'"
            End Get
        End Property
#End Region

        ''' <summary>
        ''' Shows the dialog modally through the CAD application. The title prefix depends on the
        ''' ModuleUse_Autograf setting. Exceptions are swallowed, and the Finally block still
        ''' releases the form.
        ''' </summary>
        Public Function startCommand() As Boolean
            Dim dlgAbout As F_HMapAG_About = Nothing
            Try
                dlgAbout = New F_HMapAG_About()
                If My.Settings.ModuleUse_Autograf = True Then
                    dlgAbout.Text = "Autograf " & dlgAbout.Text
                Else
                    dlgAbout.Text = "HMap " & dlgAbout.Text
                End If
                Application.ShowModalDialog(dlgAbout)
            Catch ex As Exception

            Finally
                ' Close and Dispose run only when the form exists and has not been disposed yet,
                ' so cleanup also works after a failed constructor or a failed display.
                If dlgAbout Is Nothing = False Then
                    If dlgAbout.IsDisposed = False Then
                        dlgAbout.Close()
                        dlgAbout.Dispose()
                    End If
                    dlgAbout = Nothing
                End If
            End Try
        End Function

        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean,
                                Optional ByVal NewBlockName As String = "") As Boolean
            If updateCommandNameOnly = False Then
                pPG.SelectedObject = Me
            End If
            setCommandName()

        End Function

    End Class

    Partial Public Class AGPunkt
        Inherits HMapClassBaseAG

        ''' <summary>
        ''' Point and block insertion command AG_PUNKT. The grid shows a separate AGPunktDetail_Menu
        ''' object, and that object's Shared startCommand is what startCommandGlobal invokes.
        ''' </summary>
        Private Const thisCommandName As String = "AG_PUNKT"
        Private pObjSettings_calledFromMenu As AGPunktDetail_Menu = Nothing

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
        End Sub
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
        End Sub

        ''' <summary>
        ''' The object must be created with a calledFrom value. If neither flag is set, this method
        ''' throws. When called from a selected object, only the caption is refreshed and the grid
        ''' is left unchanged.
        ''' </summary>
        Public Overrides Function setPropertyGridContent(ByVal updateCommandNameOnly As Boolean,
                                Optional ByVal NewBlockName As String = "") As Boolean
            If pCalledFromMenu Then
                If Not updateCommandNameOnly Then
                    ' A new detail object is created on every call, so its fields are read again
                    ' from the current user settings.
                    pPG.SelectedObject = New AGPunktDetail_Menu(pPG)
                    ' The name goes through the BlockName setter, so it is trimmed, checked and
                    ' saved as the new default just like a manual entry.
                    If Not String.IsNullOrEmpty(NewBlockName) Then
                        ' eine BlockNeuDefinition (meistens aus zB. einem KleinPunktBlock oder Minipunktblock) 
                        ' vom Eingelesenen BlockNamen in den CAD-ElementBlocknamen pro Layer zu definieren
                        CType(pPG.SelectedObject, AGPunktDetail_Menu).BlockName = NewBlockName
                    End If
                End If
            ElseIf pCalledFromSelectedObject Then
            Else
                Throw New Exception("Not supported yet (not fromMenu as well as not fromSelectedObject)")
            End If
            setCommandName()

        End Function

        ''' <summary>
        ''' Settings shown in the grid when AG_PUNKT is started from the menu. It does not derive
        ''' from HMapClassBaseAG, and it keeps its own reference to the grid.
        ''' </summary>
        Public Class AGPunktDetail_Menu


            Private pPG As PropertyGrid = Nothing
            ''' <summary>
            ''' All four fields start from user settings when the object is constructed.
            ''' </summary>
            Private pObjLayerName As String = My.Settings.HMapAG_BlockInsert_LayerNameDefault
            Private pObjBlockName As String = My.Settings.HMapAG_BlockInsert_BlocknameDefault
            Private pPnrNext As String = My.Settings.AppForm_Point_VorgabePNR
            Private pPnrCount As Boolean = My.Settings.HMapAG_BlockInsert_PnrCount

            Public Sub New(ByRef PG As PropertyGrid)
                pPG = PG
            End Sub

            <Browsable(True), DisplayName("Layername"), Description("Layername für Punkt-/Block-Objekt"),
             CategoryAttribute("Punkt/Block")>
            Public Property LayerName As String
                Set(value As String)
                    ' The value is trimmed first, so " Punkte " becomes "Punkte". An empty value,
                    ' or one containing \ / | : ; " ' = * ? < >, is rejected with a message and
                    ' the old name is kept.
                    Dim NewBlock As String = value.Trim()
                    If String.IsNullOrEmpty(NewBlock) Then
                        MsgBox("Ungültiger Layername, darf nicht leer sein")
                    ElseIf NewBlock.IndexOfAny("\/|:;""'=*?<>".ToCharArray) >= 0 Then
                        MsgBox("Ungültige Zeichen in Layername (ungültig: \/|:;""'=*?<>)")
                    Else
                        ' Only a real change updates the field, and the new name becomes the saved
                        ' default at once.
                        If pObjLayerName <> NewBlock Then
                            pObjLayerName = NewBlock
                            My.Settings.HMapAG_BlockInsert_LayerNameDefault = NewBlock
                            My.Settings.Save()
                        End If

                    End If
                End Set
                Get
                    Return pObjLayerName
                End Get
            End Property

            <Browsable(True), DisplayName("Blockname"), Description("Blockname für Punkt-/Block-Objekt"),
             CategoryAttribute("Punkt/Block")>
            Public Property BlockName As String
                Set(value As String)
                    ' Uses the same trimming and character rules as LayerName. A valid new name
                    ' also becomes the default block name immediately.
                    Dim NewBlock As String = value.Trim()
                    If String.IsNullOrEmpty(NewBlock) Then
                        MsgBox("Ungültiger Blockname, darf nicht leer sein")
                    ElseIf NewBlock.IndexOfAny("\/|:;""'=*?<>".ToCharArray) >= 0 Then
                        MsgBox("Ungültige Zeichen in Blockname (ungültig: \/|:;""'=*?<>)")
                    Else
                        If pObjBlockName <> NewBlock Then
                            pObjBlockName = NewBlock
                            My.Settings.HMapAG_BlockInsert_BlocknameDefault = NewBlock
                            My.Settings.Save()
                        End If

                    End If
                End Set
                Get
                    Return pObjBlockName
                End Get
            End Property


            <DisplayName("Punktnummer nächste"), Description("Punktnummer, welche als nächste zu verwenden ist (gilt nur für Blöcke mit Punktnummer)"),
             CategoryAttribute("Punkt/Block")>
            Public Property Point_VorgabePNR As String
                Get
                    Return pPnrNext
                End Get
                Set(value As String)
                    ' No check is applied. The value is persisted only when startCommand calls
                    ' saveAsDefaults; the counting flag below is handled the same way.
                    pPnrNext = value
                End Set
            End Property

            <DisplayName("Punktnummer hochzählen"), Description("Punktnummer mit jedem neuen Setzen autom. hochzählen."),
             CategoryAttribute("Punkt/Block")>
            Public Property Point_PnrCount As Boolean
                Get
                    Return pPnrCount
                End Get
                Set(value As Boolean)
                    pPnrCount = value
                End Set
            End Property

            ''' <summary>
            ''' Saves the number defaults first, then turns the block name into a file that can be
            ''' inserted, and then inserts it on the chosen layer. The result is set to True up
            ''' front and is not changed afterwards.
            ''' </summary>
            Public Shared Function startCommand(ByRef HMapObj As AGPunktDetail_Menu) As Boolean
                startCommand = True
                ' Defaults speichern
                saveAsDefaults(HMapObj)

                Dim sBlock As String = HMapObj.pObjBlockName
                ' The lookup key is "TORTERIOKey_" plus the upper-cased block name; a hit replaces
                ' the name with the stored full block name.
                If HMapSymbols.HMapBlockInfos.Contains("TORTERIOKey_" & sBlock.ToUpper) = True Then
                    sBlock = CType(HMapSymbols.HMapBlockInfos("TORTERIOKey_" & sBlock.ToUpper), Type2Block).BlockFullName
                Else
                    ' When the block is not in the info table, the symbol folder two levels above
                    ' the application directory is searched recursively for a drawing named after
                    ' the block.
                    Dim SymbolDir As String = IO.Path.Combine(My.Application.Info.DirectoryPath, "..\..\Symbols\HMap\")
                    Dim sResults As System.Collections.ObjectModel.ReadOnlyCollection(Of String) =
                        My.Computer.FileSystem.GetFiles(SymbolDir, FileIO.SearchOption.SearchAllSubDirectories,
                                                        New String() {sBlock & ".dwg"})
                    ' The first hit replaces the name with that file's full path. With no hit, the
                    ' plain block name is kept.
                    If sResults IsNot Nothing AndAlso sResults.Count > 0 Then
                        ' Diese Zeichnung ist im Verzeichnis vorhanden
                        sBlock = sResults(0)
                    End If
                End If
                ' Makes sure the name has a drawing extension, checked without regard to case. For
                ' example, "Baum" becomes "Baum.DWG", while "C:\x\Baum.dwg" is left as it is.
                If sBlock.ToUpper.EndsWith(".DWG") = False Then sBlock = sBlock & ".DWG"

                ' The CAD window gets focus before the insertion is started.
                TORTERIOAcadConn.TORTERIOAcConn.AcSetFocus()

                ' nicht über F_HMapPunkt gehen - kein Formular können Layer übergeben werden, welches sich dann öffnet 
                AppGlobal.AcadInsertSimulate(sBlock, False, Nothing, True, HMapObj.pObjLayerName)

            End Function

            ''' <summary>
            ''' Persists only the next point number and the counting flag. The layer and block names
            ''' were already saved by their setters. Errors are reported through MessageAdd2 and are
            ''' not thrown.
            ''' </summary>
            Public Shared Function saveAsDefaults(ByRef HMapObj As AGPunktDetail_Menu) As Boolean
                Dim ErrCode As Boolean = False
                Try
                    My.Settings.AppForm_Point_VorgabePNR = HMapObj.pPnrNext
                    My.Settings.HMapAG_BlockInsert_PnrCount = HMapObj.pPnrCount

                    My.Settings.Save()
                Catch ex As Exception
                    MessageAdd2("Fehler beim Speichern der Vorgabewerte", ex, MsgTypes.All, False, Nothing)
                End Try
            End Function

        End Class

    End Class

    Partial Public Class AGPunktKlein
        Inherits HMapClassBaseAG

        ''' <summary>
        ''' Command AG_CALCKLEINPUNKT. Its grid fields start from the same user settings that
        ''' AG_PUNKT uses, so both commands share the default point number, layer and block name.
        ''' </summary>
        Private Const thisCommandName As String = "AG_CALCKLEINPUNKT"

        Private pPnrNext As String = My.Settings.AppForm_Point_VorgabePNR
        Private pObjLayerName As String = My.Settings.HMapAG_BlockInsert_LayerNameDefault
        Private pObjBlockName As String = My.Settings.HMapAG_BlockInsert_BlocknameDefault

        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox)
            MyBase.New(PG, TxtBox, thisCommandName)
        End Sub
        Public Sub New(ByRef PG As PropertyGrid, ByRef TxtBox As TextBox, ByVal calledFrom As ValueSource)
            MyBase.New(PG, TxtBox, thisCommandName, calledFrom)
        End Sub

        <DisplayName("Punktnummer nächste"), Description("Punktnummer, welche als nächste zu verwenden ist (gilt nur für Blöcke mit Punktnummer)"),
         CategoryAttribute("Punkt/Block")>
        Public Property Point_VorgabePNR As String
            Get
                Return pPnrNext
            End Get
            Set(value As String)
                ' No check is applied, and this property does not write back to the user setting.
                pPnrNext = value
            End Set
        End Property

        <Browsable(True), DisplayName("Layername"), Description("Layername für Punkt-/Block-Objekt"),
         CategoryAttribute("Punkt/Block")>
        Public Property LayerName As String
            Set(value As String)
                ' Uses the same trimming and character rules as AGPunktDetail_Menu.LayerName. A
                ' valid change also updates the shared default layer setting immediately.
                Dim NewBlock As String = value.Trim()
                If String.IsNullOrEmpty(NewBlock) Then
                    MsgBox("Ungültiger Layername, darf nicht leer sein")
                ElseIf NewBlock.IndexOfAny("\/|:;""'=*?<>".ToCharArray) >= 0 Then
                    MsgBox("Ungültige Zeichen in Layername (ungültig: \/|:;""'=*?<>)")
                Else
                    If pObjLayerName <> NewBlock Then
                        pObjLayerName = NewBlock
                        My.Settings.HMapAG_BlockInsert_LayerNameDefault = NewBlock
                        My.Settings.Save()
                    End If

                End If
            End Set
            Get
                Return pObjLayerName
            End Get
        End Property


    End Class

End Class
