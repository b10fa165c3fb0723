' Stand-in for the BricsCAD .NET API (Teigha.DatabaseServices): layouts and their plot settings, the
' layout manager of the working drawing, and annotation scales (object contexts) of the in-memory
' drawing.
Imports Teigha.Runtime

Namespace Teigha.DatabaseServices

    Public Class PlotSettings
        Inherits DBObject

        Friend mModelType As Boolean
        Friend mPlotConfig As String = "None"
        Friend mMedia As String = ""

        Public Sub New(modelType As Boolean)
            mModelType = modelType
        End Sub

        Friend Sub New()
        End Sub

        Public Sub CopyFrom(otherObject As PlotSettings)
            mModelType = otherObject.mModelType
            mPlotConfig = otherObject.mPlotConfig
            mMedia = otherObject.mMedia
        End Sub
    End Class

    ''' <summary>Sets the device and paper of plot settings (this host knows no devices: the names are kept as given).</summary>
    Public Class PlotSettingsValidator
        Private Shared ReadOnly sCurrent As New PlotSettingsValidator

        Public Shared ReadOnly Property Current As PlotSettingsValidator
            Get
                Return sCurrent
            End Get
        End Property

        Public Sub SetPlotConfigurationName(plotSet As PlotSettings, plotDeviceName As String, mediaName As String)
            plotSet.mPlotConfig = If(plotDeviceName, "None")
            If mediaName IsNot Nothing Then plotSet.mMedia = mediaName
        End Sub
    End Class

    Public Class Layout
        Inherits PlotSettings

        Friend mLayoutName As String = ""
        Friend mBlockId As ObjectId
        Friend mTabOrder As Integer

        Public Sub New()
        End Sub

        Public Property LayoutName As String
            Get
                Return mLayoutName
            End Get
            Set(value As String)
                mLayoutName = value
            End Set
        End Property

        Public ReadOnly Property BlockTableRecordId As ObjectId
            Get
                Return mBlockId
            End Get
        End Property

        Public ReadOnly Property TabSelected As Boolean
            Get
                Return mDb IsNot Nothing AndAlso String.Equals(mDb.mCurrentLayout, mLayoutName, StringComparison.OrdinalIgnoreCase)
            End Get
        End Property

        Friend Overrides Sub MapIds(map As Func(Of ObjectId, ObjectId))
            MyBase.MapIds(map)
            mBlockId = map(mBlockId)
        End Sub
    End Class

    ''' <summary>The layouts of the working drawing.</summary>
    Public Class LayoutManager
        Private Shared ReadOnly sCurrent As New LayoutManager

        Public Shared ReadOnly Property Current As LayoutManager
            Get
                Return sCurrent
            End Get
        End Property

        Private ReadOnly Property Db As Database
            Get
                Dim d = HostApplicationServices.WorkingDatabase
                If d Is Nothing Then Throw New Teigha.Runtime.Exception(ErrorStatus.NoDatabase)
                Return d
            End Get
        End Property

        Public Property CurrentLayout As String
            Get
                Return Db.mCurrentLayout
            End Get
            Set(value As String)
                Dim id = GetLayoutId(value)
                If id.IsNull Then Throw New Teigha.Runtime.Exception(ErrorStatus.KeyNotFound, "no layout: " & value)
                Db.mCurrentLayout = DirectCast(id.Target, Layout).LayoutName
            End Set
        End Property

        Public Function GetLayoutId(name As String) As ObjectId
            Dim d = DirectCast(Db.LayoutDictionaryId.Target, DBDictionary)
            If d.Contains(name) Then Return d.GetAt(name)
            Return ObjectId.Null
        End Function

        ''' <summary>Erases a paper space layout with its block (the model layout can't be deleted).</summary>
        Public Sub DeleteLayout(name As String)
            Dim id = GetLayoutId(name)
            If id.IsNull Then Throw New Teigha.Runtime.Exception(ErrorStatus.KeyNotFound, "no layout: " & name)
            Dim lay = DirectCast(id.Target, Layout)
            If lay.mModelType Then Throw New Teigha.Runtime.Exception(ErrorStatus.NotApplicable, "the model layout can't be deleted")
            Dim d = DirectCast(Db.LayoutDictionaryId.Target, DBDictionary)
            Dim blk = lay.mBlockId.Target
            d.Remove(name)
            lay.Erase()
            If blk IsNot Nothing Then blk.Erase()
            If String.Equals(Db.mCurrentLayout, name, StringComparison.OrdinalIgnoreCase) Then Db.mCurrentLayout = "Model"
        End Sub

        ''' <summary>A new paper space layout with a block of its own.</summary>
        Public Function CreateLayout(newLayoutName As String) As ObjectId
            Return Db.CreateLayout(newLayoutName)
        End Function
    End Class

    Public MustInherit Class ObjectContext
        Inherits RXObject

        Public MustOverride ReadOnly Property Name As String
    End Class

    ''' <summary>A drawing scale: paper units to drawing units (1:500 is 1 to 500).</summary>
    Public Class AnnotationScale
        Inherits ObjectContext

        Friend mName As String
        Friend mPaperUnits As Double = 1
        Friend mDrawingUnits As Double = 1

        ''' <summary>
        ''' No member here can change the name or units, so a scale made with this constructor keeps
        ''' an empty name and AddContext always rejects it. The library class lets Name, PaperUnits
        ''' and DrawingUnits be set before the scale is added.
        ''' </summary>
        Public Sub New()
            mName = ""
        End Sub

        Friend Sub New(name As String, paperUnits As Double, drawingUnits As Double)
            mName = name
            mPaperUnits = paperUnits
            mDrawingUnits = drawingUnits
        End Sub

        Public Overrides ReadOnly Property Name As String
            Get
                Return mName
            End Get
        End Property

        Public ReadOnly Property Scale As Double
            Get
                Return mPaperUnits / mDrawingUnits
            End Get
        End Property

    End Class

    ''' <summary>The contexts of one kind that a drawing knows (here: its annotation scales).</summary>
    Public Class ObjectContextCollection
        Inherits RXObject
        Implements IEnumerable

        Private ReadOnly mDb As Database
        Private ReadOnly mName As String

        Friend Sub New(db As Database, name As String)
            mDb = db
            mName = name
        End Sub

        Public ReadOnly Property Name As String
            Get
                Return mName
            End Get
        End Property

        Public Function HasContext(contextName As String) As Boolean
            Return mDb.mScales.Exists(Function(s) String.Equals(s.mName, contextName, StringComparison.OrdinalIgnoreCase))
        End Function

        Public Sub AddContext(context As ObjectContext)
            Dim s = TryCast(context, AnnotationScale)
            If s Is Nothing OrElse String.IsNullOrEmpty(s.Name) Then Throw New Teigha.Runtime.Exception(ErrorStatus.InvalidInput)
            If HasContext(s.Name) Then Throw New Teigha.Runtime.Exception(ErrorStatus.DuplicateKey, "scale exists: " & s.Name)
            mDb.mScales.Add(New AnnotationScale(s.mName, s.mPaperUnits, s.mDrawingUnits))
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return mDb.mScales.ToList().GetEnumerator()
        End Function
    End Class

    Public Class ObjectContextManager
        Inherits RXObject

        Private ReadOnly mDb As Database

        Friend Sub New(db As Database)
            mDb = db
        End Sub

        ''' <summary>The collection of a kind of context; this host knows "ACDB_ANNOTATIONSCALES".</summary>
        Public Function GetContextCollection(collectionName As String) As ObjectContextCollection
            If Not String.Equals(collectionName, "ACDB_ANNOTATIONSCALES", StringComparison.OrdinalIgnoreCase) Then Return Nothing
            Return New ObjectContextCollection(mDb, "ACDB_ANNOTATIONSCALES")
        End Function
    End Class
End Namespace
