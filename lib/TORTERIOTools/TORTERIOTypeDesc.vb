' The maker's base class for objects with run-time properties
' (TORTERIO.TORTERIOTools.TORTERIOTypeDescriptor.TORTERIOTypeDesc), written from its callers.
'
' Besides the properties that its class declares, an object can be given properties at run time
' (AddProperty) whose values it keeps itself (Item). Through ICustomTypeDescriptor a PropertyGrid
' shows both kinds: the declared ones as usual, the added ones with their display name,
' description, category, converter, editor and read-only flag.
Imports System.ComponentModel
Imports System.Drawing.Design

Namespace TORTERIO.TORTERIOTools.TORTERIOTypeDescriptor

    ''' <summary>
    ''' Run-time properties live in two stores kept in step: pProps holds the descriptors in the
    ''' order they were added, and pValues holds the values by name. Both look names up
    ''' case-insensitively, so "Width" and "WIDTH" are the same property. A property grid reaches
    ''' the values through TORTERIOTypeDescProperty.GetValue and SetValue, which call back into
    ''' Item.
    ''' </summary>
    Public Class TORTERIOTypeDesc
        Implements ICustomTypeDescriptor

        ''' <summary>
        ''' May be Nothing, in which case GetClassName falls back to the default class name of this
        ''' object.
        ''' </summary>
        Private ReadOnly pParentType As Type
        Private ReadOnly pProps As New List(Of TORTERIOTypeDescProperty)
        ''' <summary>
        ''' Uses OrdinalIgnoreCase like FindProperty and the FindIndex in AddProperty, so a name
        ''' found as a descriptor is also found as a value.
        ''' </summary>
        Private ReadOnly pValues As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        ''' <param name="ParentClassType">The class the object stands for; it names the object
        ''' in a property grid.</param>
        Public Sub New(ByVal ParentClassType As Type)
            pParentType = ParentClassType
        End Sub

#Region "Run-time properties"

        ''' <summary>
        ''' Adds (or redefines) a run-time property and sets it to DefaultValue, converted to
        ''' PropType where possible.
        ''' </summary>
        Public Sub AddProperty(ByVal Name As String, ByVal DisplayName As String, ByVal PropType As Type,
                               ByVal Description As String, ByVal DefaultValue As Object, ByVal Category As String,
                               ByVal Converter As TypeConverter, ByVal Editor As UITypeEditor,
                               ByVal IsReadOnly As Boolean)
            ' Nothing as the attribute array means the descriptor carries only the display name,
            ' description, category and read-only attributes built for it.
            AddProperty(Name, DisplayName, PropType, Description, DefaultValue, Category, Converter, Editor, Nothing, IsReadOnly)
        End Sub

        ''' <summary>As above, with further attributes for the property grid.</summary>
        Public Sub AddProperty(ByVal Name As String, ByVal DisplayName As String, ByVal PropType As Type,
                               ByVal Description As String, ByVal DefaultValue As Object, ByVal Category As String,
                               ByVal Converter As TypeConverter, ByVal Editor As UITypeEditor,
                               ByVal Attributes As Attribute(), ByVal IsReadOnly As Boolean)
            If String.IsNullOrEmpty(Name) Then Throw New ArgumentException("Property name is empty", NameOf(Name))
            ' A missing type becomes Object, and ConvertValue then keeps any default exactly as
            ' given.
            If PropType Is Nothing Then PropType = GetType(Object)
            ' An empty display name falls back to Name, so every run-time property has a
            ' DisplayNameAttribute.
            Dim prop As New TORTERIOTypeDescProperty(Name, If(String.IsNullOrEmpty(DisplayName), Name, DisplayName),
                                                     PropType, Description, Category, Converter, Editor, Attributes, IsReadOnly)
            Dim idx As Integer = pProps.FindIndex(Function(p) String.Equals(p.Name, Name, StringComparison.OrdinalIgnoreCase))
            ' A redefined property replaces its descriptor in place, so it keeps its position in
            ' GetAllProperties. Its value is reset to the new default on the next line.
            If idx >= 0 Then pProps(idx) = prop Else pProps.Add(prop)
            pValues(Name) = ConvertValue(DefaultValue, PropType)
        End Sub

        ''' <summary>
        ''' The value of a run-time property; Nothing if there is no such property. Setting a
        ''' property that does not exist adds it, typed by the value.
        ''' </summary>
        Default Public Property Item(ByVal PropName As String) As Object
            Get
                Dim v As Object = Nothing
                ' A property that exists but holds Nothing cannot be told apart from a missing one
                ' here.
                If PropName IsNot Nothing AndAlso pValues.TryGetValue(PropName, v) Then Return v
                Return Nothing
            End Get
            Set(ByVal value As Object)
                If PropName Is Nothing Then Throw New ArgumentNullException(NameOf(PropName))
                Dim prop As TORTERIOTypeDescProperty = FindProperty(PropName)
                If prop Is Nothing Then
                    ' A property added through the setter is writable, has no category, and uses
                    ' its name as display name and description. A Nothing value makes it a String
                    ' property. Setting 2.5 on a new name creates a Double property.
                    AddProperty(PropName, PropName, If(value Is Nothing, GetType(String), value.GetType), PropName,
                                value, "", Nothing, Nothing, False)
                Else
                    ' An existing property keeps its declared type: "12" set on an Integer
                    ' property is stored as 12.
                    pValues(PropName) = ConvertValue(value, prop.PropertyType)
                End If
            End Set
        End Property

        ''' <summary>
        ''' The run-time properties (TORTERIOTypeDescProperty) first, in the order they were added,
        ''' then the properties the class declares.
        ''' </summary>
        <Browsable(False)>
        Public ReadOnly Property GetAllProperties As PropertyDescriptorCollection
            Get
                ' The run-time descriptors come first. The True argument makes TypeDescriptor skip
                ' this class's own ICustomTypeDescriptor, so the declared properties come from
                ' reflection and the run-time ones are not listed twice.
                Dim all As New List(Of PropertyDescriptor)(pProps)
                For Each pd As PropertyDescriptor In TypeDescriptor.GetProperties(Me, True)
                    all.Add(pd)
                Next
                Return New PropertyDescriptorCollection(all.ToArray, True)
            End Get
        End Property

        Private Function FindProperty(ByVal PropName As String) As TORTERIOTypeDescProperty
            ' Returns Nothing when there is no such property; the Item setter relies on this to
            ' decide between adding and converting.
            Return pProps.Find(Function(p) String.Equals(p.Name, PropName, StringComparison.OrdinalIgnoreCase))
        End Function

        ''' <summary>
        ''' Converts a value to the property's type. Nothing and "" give Nothing for non-text
        ''' types; a value that cannot be converted is kept as it is.
        ''' </summary>
        Private Shared Function ConvertValue(ByVal value As Object, ByVal PropType As Type) As Object
            If value Is Nothing OrElse PropType Is Nothing Then Return value
            ' A Nullable type converts as its underlying type, so Integer? is handled like
            ' Integer.
            Dim target As Type = If(Nullable.GetUnderlyingType(PropType), PropType)
            ' Values that already fit, and every Object-typed property, skip all conversion.
            If target.IsInstanceOfType(value) OrElse target Is GetType(Object) Then Return value
            ' Blank text for a non-text type clears the value; "  " set on an Integer property
            ' gives Nothing.
            If TypeOf value Is String AndAlso target IsNot GetType(String) AndAlso CStr(value).Trim.Length = 0 Then Return Nothing
            Try
                If target.IsEnum Then
                    ' Enum names are parsed without regard to case, and numbers are mapped through
                    ' ToObject.
                    If TypeOf value Is String Then Return [Enum].Parse(target, CStr(value), True)
                    Return [Enum].ToObject(target, value)
                End If
                If TypeOf value Is IConvertible AndAlso GetType(IConvertible).IsAssignableFrom(target) Then
                    ' Conversion uses the current culture, so the decimal separator of text input
                    ' follows the user's settings.
                    Return Convert.ChangeType(value, target, Globalization.CultureInfo.CurrentCulture)
                End If
                ' Types that are not IConvertible fall back to their TypeConverter, and only when
                ' it accepts the value's type.
                Dim conv As TypeConverter = TypeDescriptor.GetConverter(target)
                If conv IsNot Nothing AndAlso conv.CanConvertFrom(value.GetType) Then Return conv.ConvertFrom(value)
            Catch ex As System.Exception
                ' Not convertible: the value is kept as given.
            End Try
            ' Reached both after a caught failure and when no route applies.
            Return value
        End Function

        ''' <summary>
        ''' GetDynValue and SetDynValue let the descriptor read and write through Item, so grid
        ''' edits get the same conversion and the same auto-add.
        ''' </summary>
        Friend Function GetDynValue(ByVal PropName As String) As Object
            Return Item(PropName)
        End Function

        Friend Sub SetDynValue(ByVal PropName As String, ByVal value As Object)
            Item(PropName) = value
        End Sub

#End Region

#Region "ICustomTypeDescriptor"

        ''' <summary>
        ''' Each member of this region passes True (noCustomTypeDesc) so that TypeDescriptor uses
        ''' the default reflection lookup instead of calling back into this interface.
        ''' </summary>
        Private Function GetAttributes() As AttributeCollection Implements ICustomTypeDescriptor.GetAttributes
            Return TypeDescriptor.GetAttributes(Me, True)
        End Function

        Private Function GetClassName() As String Implements ICustomTypeDescriptor.GetClassName
            ' A property grid names the object after the class it stands for, not after this
            ' helper class.
            If pParentType IsNot Nothing Then Return pParentType.FullName
            Return TypeDescriptor.GetClassName(Me, True)
        End Function

        Private Function GetComponentName() As String Implements ICustomTypeDescriptor.GetComponentName
            Return TypeDescriptor.GetComponentName(Me, True)
        End Function

        Private Function GetConverter() As TypeConverter Implements ICustomTypeDescriptor.GetConverter
            Return TypeDescriptor.GetConverter(Me, True)
        End Function

        Private Function GetDefaultEvent() As EventDescriptor Implements ICustomTypeDescriptor.GetDefaultEvent
            Return TypeDescriptor.GetDefaultEvent(Me, True)
        End Function

        Private Function GetDefaultProperty() As PropertyDescriptor Implements ICustomTypeDescriptor.GetDefaultProperty
            Return TypeDescriptor.GetDefaultProperty(Me, True)
        End Function

        Private Function GetEditor(ByVal editorBaseType As Type) As Object Implements ICustomTypeDescriptor.GetEditor
            Return TypeDescriptor.GetEditor(Me, editorBaseType, True)
        End Function

        Private Function GetEvents() As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
            Return TypeDescriptor.GetEvents(Me, True)
        End Function

        Private Function GetEvents(ByVal attributes() As Attribute) As EventDescriptorCollection Implements ICustomTypeDescriptor.GetEvents
            Return TypeDescriptor.GetEvents(Me, attributes, True)
        End Function

        Private Function GetProperties() As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
            ' Nothing as the filter lets every run-time property through.
            Return GetProperties(Nothing)
        End Function

        ''' <summary>The declared properties and the run-time ones that carry every filter attribute.</summary>
        Private Function GetProperties(ByVal attributes() As Attribute) As PropertyDescriptorCollection Implements ICustomTypeDescriptor.GetProperties
            Dim list As New List(Of PropertyDescriptor)
            ' The declared properties are filtered by TypeDescriptor itself; the run-time ones are
            ' filtered below.
            For Each pd As PropertyDescriptor In TypeDescriptor.GetProperties(Me, attributes, True)
                list.Add(pd)
            Next
            For Each p As TORTERIOTypeDescProperty In pProps
                Dim ok As Boolean = True
                If attributes IsNot Nothing Then
                    For Each a As Attribute In attributes
                        ' Every non-Nothing filter attribute must be contained in the descriptor's
                        ' attributes, and one missing attribute drops the property.
                        If a IsNot Nothing AndAlso Not p.Attributes.Contains(a) Then ok = False : Exit For
                    Next
                End If
                If ok Then list.Add(p)
            Next
            ' Here the run-time properties follow the declared ones, the reverse of the order in
            ' GetAllProperties.
            Return New PropertyDescriptorCollection(list.ToArray)
        End Function

        Private Function GetPropertyOwner(ByVal pd As PropertyDescriptor) As Object Implements ICustomTypeDescriptor.GetPropertyOwner
            ' Returning Me makes the grid pass this object as the component to the descriptors'
            ' GetValue and SetValue.
            Return Me
        End Function

#End Region

        ''' <summary>A run-time property of a TORTERIOTypeDesc object.</summary>
        Public Class TORTERIOTypeDescProperty
            Inherits PropertyDescriptor

            Private ReadOnly pType As Type
            Private ReadOnly pReadOnly As Boolean
            Private ReadOnly pConverter As TypeConverter
            Private ReadOnly pEditor As UITypeEditor

            Friend Sub New(ByVal Name As String, ByVal DisplayName As String, ByVal PropType As Type,
                           ByVal Description As String, ByVal Category As String,
                           ByVal Converter As TypeConverter, ByVal Editor As UITypeEditor,
                           ByVal Attributes As Attribute(), ByVal IsReadOnly As Boolean)
                ' The base class keeps the built attributes, and from them it provides the display
                ' name, description and category.
                MyBase.New(Name, BuildAttributes(DisplayName, Description, Category, Attributes, IsReadOnly))
                pType = PropType
                pReadOnly = IsReadOnly
                pConverter = Converter
                pEditor = Editor
            End Sub

            Private Shared Function BuildAttributes(ByVal DisplayName As String, ByVal Description As String,
                                                    ByVal Category As String, ByVal Extra As Attribute(),
                                                    ByVal IsReadOnly As Boolean) As Attribute()
                Dim list As New List(Of Attribute)
                ' Extra attributes go in first with Nothing entries dropped, and the standard ones
                ' are appended after them.
                If Extra IsNot Nothing Then list.AddRange(Extra.Where(Function(a) a IsNot Nothing))
                list.Add(New DisplayNameAttribute(DisplayName))
                If Not String.IsNullOrEmpty(Description) Then list.Add(New DescriptionAttribute(Description))
                If Not String.IsNullOrEmpty(Category) Then list.Add(New CategoryAttribute(Category))
                ' The read-only flag is stored twice: as an attribute for the grid and in
                ' pReadOnly, which SetValue checks.
                list.Add(If(IsReadOnly, ReadOnlyAttribute.Yes, ReadOnlyAttribute.No))
                Return list.ToArray
            End Function

            Public Overrides ReadOnly Property ComponentType As Type
                Get
                    ' The same for every run-time property, whichever object holds it.
                    Return GetType(TORTERIOTypeDesc)
                End Get
            End Property

            Public Overrides ReadOnly Property IsReadOnly As Boolean
                Get
                    Return pReadOnly
                End Get
            End Property

            Public Overrides ReadOnly Property PropertyType As Type
                Get
                    Return pType
                End Get
            End Property

            Public Overrides ReadOnly Property Converter As TypeConverter
                Get
                    ' A given converter takes precedence. Otherwise the base class chooses one
                    ' from PropertyType.
                    If pConverter IsNot Nothing Then Return pConverter
                    Return MyBase.Converter
                End Get
            End Property

            Public Overrides Function GetEditor(ByVal editorBaseType As Type) As Object
                ' The given editor is returned only when it fits the requested editor base type.
                ' Any other request goes to the default lookup.
                If pEditor IsNot Nothing AndAlso editorBaseType IsNot Nothing AndAlso editorBaseType.IsInstanceOfType(pEditor) Then Return pEditor
                Return MyBase.GetEditor(editorBaseType)
            End Function

            Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
                ' Run-time properties cannot be reset: ResetValue does nothing and
                ' ShouldSerializeValue is always False.
                Return False
            End Function

            Public Overrides Sub ResetValue(ByVal component As Object)
            End Sub

            ''' <summary>The property's value in the given object (Nothing for other objects).</summary>
            Public Overrides Function GetValue(ByVal component As Object) As Object
                Dim td As TORTERIOTypeDesc = TryCast(component, TORTERIOTypeDesc)
                ' Components of any other class read as Nothing.
                If td Is Nothing Then Return Nothing
                Return td.GetDynValue(Name)
            End Function

            Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
                Dim td As TORTERIOTypeDesc = TryCast(component, TORTERIOTypeDesc)
                ' Writes to read-only properties or to other components are dropped without an
                ' error, and no ValueChanged is raised.
                If td Is Nothing OrElse pReadOnly Then Return
                td.SetDynValue(Name, value)
                ' Raised after the store, so listeners already read the converted value.
                OnValueChanged(component, EventArgs.Empty)
            End Sub

            Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
                Return False
            End Function
        End Class

    End Class

End Namespace
