' Stand-in for the BricsCAD .NET API (Teigha.Runtime): the attributes and the interface by which
' the host finds a plug-in's start code, its typed commands and its LISP functions.
Namespace Teigha.Runtime

    ''' <summary>Implemented by the class that the host calls when it loads and unloads the assembly.</summary>
    Public Interface IExtensionApplication
        Sub Initialize()
        Sub Terminate()
    End Interface

    <Flags>
    Public Enum CommandFlags
        Modal = 0
        Transparent = 1
        UsePickSet = 2
        Redraw = 4
        NoPerspective = 8
        NoMultiple = 16
        NoTileMode = 32
        NoPaperSpace = 64
        NoOem = 256
        Undefined = 512
        InProgress = 1024
        Defun = 2048
        NoNewStack = 65536
        NoInternalLock = 131072
        DocReadLock = 524288
        DocExclusiveLock = 1048576
        Session = 2097152
        Interruptible = 4194304
        NoHistory = 8388608
        NoUndoMarker = 16777216
        NoBlockEditor = 33554432
    End Enum

    ''' <summary>Marks a shared or instance method as a typed command.</summary>
    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
    Public NotInheritable Class CommandMethodAttribute
        Inherits Attribute
        Public ReadOnly Property GroupName As String
        Public ReadOnly Property GlobalName As String
        Public ReadOnly Property LocalizedNameId As String
        Public ReadOnly Property Flags As CommandFlags
        Public Sub New(globalName As String)
            Me.New(Nothing, globalName, Nothing, CommandFlags.Modal)
        End Sub
        Public Sub New(globalName As String, flags As CommandFlags)
            Me.New(Nothing, globalName, Nothing, flags)
        End Sub
        Public Sub New(groupName As String, globalName As String, flags As CommandFlags)
            Me.New(groupName, globalName, Nothing, flags)
        End Sub
        Public Sub New(groupName As String, globalName As String, localizedNameId As String, flags As CommandFlags)
            Me.GroupName = groupName
            Me.GlobalName = globalName
            Me.LocalizedNameId = localizedNameId
            Me.Flags = flags
        End Sub
    End Class

    ''' <summary>Marks a method as a LISP function: Function f(args As ResultBuffer) As Object.</summary>
    <AttributeUsage(AttributeTargets.Method, AllowMultiple:=True)>
    Public NotInheritable Class LispFunctionAttribute
        Inherits Attribute
        Public ReadOnly Property GlobalName As String
        Public ReadOnly Property LocalizedNameId As String
        Public Sub New(globalName As String)
            Me.GlobalName = globalName
        End Sub
        Public Sub New(globalName As String, localizedNameId As String)
            Me.GlobalName = globalName
            Me.LocalizedNameId = localizedNameId
        End Sub
    End Class

    ''' <summary>Names the class that implements IExtensionApplication (optional; the host searches otherwise).</summary>
    <AttributeUsage(AttributeTargets.Assembly)>
    Public NotInheritable Class ExtensionApplicationAttribute
        Inherits Attribute
        Public ReadOnly Property Type As Type
        Public Sub New(type As Type)
            Me.Type = type
        End Sub
    End Class

    ''' <summary>Names a class holding commands (optional; the host searches every type otherwise).</summary>
    <AttributeUsage(AttributeTargets.Assembly, AllowMultiple:=True)>
    Public NotInheritable Class CommandClassAttribute
        Inherits Attribute
        Public ReadOnly Property Type As Type
        Public Sub New(type As Type)
            Me.Type = type
        End Sub
    End Class

    ''' <summary>Type codes of the values in a ResultBuffer passed to and from LISP functions.</summary>
    Public Enum LispDataType As Short
        None = 5000
        [Double] = 5001
        Point2d = 5002
        Int16 = 5003
        Angle = 5004
        Text = 5005
        ObjectId = 5006
        SelectionSet = 5007
        Orientation = 5008
        Point3d = 5009
        Int32 = 5010
        Void = 5014
        ListBegin = 5016
        ListEnd = 5017
        DottedPair = 5018
        Nil = 5019
        DxfCode0 = 5020
        T_atom = 5021
    End Enum

End Namespace
