' Holds the two settings that decide how a clock element is drawn: a DrawObject choice and a pen
' width. They live in a serializable value type, paired with a TypeConverter that lets a property
' grid expand the value and rebuild it. Because a structure is copied by value, editing one
' sub-property in a designer cannot change the stored value in place. The converter's
' CreateInstance therefore builds a new DrawingObject from both sub-property values, which
' GetProperties lists in a fixed order.
Imports System, System.Drawing, System.Windows.Forms, System.ComponentModel, System.ComponentModel.Design.Serialization
Namespace AnalogClock
<Serializable(), _
TypeConverter(GetType(CommonLibVB.AnalogClock.DrawingObjectConverter)), _
DebuggerNonUserCode()> _
Public Structure DrawingObject

    Private _drawObject As DrawObject
    Private _penWidth As Single

    <DefaultValue(GetType(DrawObject), "Brush"), _
    Description("Indicates the drawing object (Pen or Brush) for the element.")> _
    Public Property DrawObject() As DrawObject
        Get
            Return Me._drawObject
        End Get
        Set(ByVal value As DrawObject)
            ' The setter rejects any value not declared in the DrawObject enum, but neither
            ' constructor makes this check, so an undefined value can still enter through New.
            If Not [Enum].IsDefined(GetType(DrawObject), value) Then
                Throw New InvalidEnumArgumentException(StringResources.LookupString(37036), value, GetType(DrawObject))
            End If
            If Me._drawObject <> value Then Me._drawObject = value
        End Set
    End Property

    <DefaultValue(1.0F), _
    Description("Indicates the drawing pen's width for the element.")> _
    Public Property PenWidth() As Single
        Get
            Return Me._penWidth
        End Get
        Set(ByVal value As Single)
            If Me._penWidth <> value Then Me._penWidth = value
        End Set
    End Property

#Region " Constructors "

    Public Sub New(ByVal drawObject As DrawObject)
        ' Supplies a pen width of 1 when only the drawing object is given.
        Me.New(drawObject, 1)
    End Sub

    Public Sub New(ByVal drawObject As DrawObject, _
                   ByVal penWidth As Single)
        Me._drawObject = drawObject
        Me._penWidth = penWidth
    End Sub

#End Region


#Region " Object Overrides "
    Public Overrides Function GetHashCode() As Integer
        ' The shifts bind tighter than Or, and Xor binds loosest, so this is (value << 28 Or value
        ' >> 4) Xor the width's hash; for an enum value of 1 the left part is 268435456 Or 0,
        ' which is then Xored with the Single's hash.
        Return CInt(Me._drawObject) << 28 Or _
               CInt(Me._drawObject) >> 4 Xor _
               Me._penWidth.GetHashCode()
    End Function
#End Region


#Region " Shared "
    ''' <summary>
    ''' Equals is not overridden in this structure, so both operators rely on the ValueType default,
    ''' which compares both fields.
    ''' </summary>
    Public Shared Operator <>(ByVal obj1 As DrawingObject, _
                              ByVal obj2 As DrawingObject) As Boolean
        Return Not obj1.Equals(obj2)
    End Operator

    Public Shared Operator =(ByVal obj1 As DrawingObject, _
                             ByVal obj2 As DrawingObject) As Boolean
        Return obj1.Equals(obj2)
    End Operator
#End Region


End Structure


#Region " Converters "

<DebuggerNonUserCode()> _
Public Class DrawingObjectConverter
    Inherits TypeConverter

    Public Overrides Function CanConvertTo(ByVal context As ITypeDescriptorContext, _
                                           ByVal destinationType As Type) As Boolean
        ' Reports that the value can become an InstanceDescriptor, the form designer code
        ' serialization asks for; any other target falls back to the base rules.
        If destinationType Is GetType(InstanceDescriptor) Then
            Return True
        Else
            Return MyBase.CanConvertTo(context, destinationType)
        End If
    End Function

    Public Overrides Function CreateInstance(ByVal context As ITypeDescriptorContext, _
                                             ByVal propertyValues As System.Collections.IDictionary) As Object
        If propertyValues Is Nothing Then
            Throw New ArgumentNullException(StringResources.LookupString(37572))
        End If

        Dim objType As Object = propertyValues(StringResources.LookupString(36963))
        Dim penWidth As Object = propertyValues(StringResources.LookupString(37621))

        ' Both entries must be present and already boxed as exactly DrawObject and Single; a pen
        ' width supplied as a Double, such as 2.0, fails the TypeOf test and throws instead of
        ' being converted.
        If objType Is Nothing OrElse penWidth Is Nothing OrElse Not TypeOf objType Is DrawObject OrElse Not TypeOf penWidth Is Single Then
            Throw New ArgumentException(StringResources.LookupString(37612))
        Else
            Return New DrawingObject(CType(objType, DrawObject), CType(penWidth, Single))
        End If
    End Function

    ''' <summary>
    ''' Returning True tells the grid that a changed sub-property is applied by calling
    ''' CreateInstance with all the values.
    ''' </summary>
    Public Overrides Function GetCreateInstanceSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function

    Public Overrides Function GetProperties(ByVal context As ITypeDescriptorContext, _
                                            ByVal value As Object, _
                                            ByVal attributes() As Attribute) As PropertyDescriptorCollection
        Dim props As PropertyDescriptorCollection = TypeDescriptor.GetProperties(GetType(DrawingObject), _
                                                                                 attributes)
        ' Sorts the descriptors into the order of the two looked-up names, so the grid shows them
        ' in that order rather than alphabetically.
        Return props.Sort(New String() {StringResources.LookupString(36963), StringResources.LookupString(37621)})
    End Function

    Public Overrides Function GetPropertiesSupported(ByVal context As ITypeDescriptorContext) As Boolean
        Return True
    End Function
End Class
#End Region

End Namespace
