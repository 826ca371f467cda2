' Provides a PropertyGrid whose default tab shows each property of the selected object under a
' name and category looked up in the resources of that object's type, falling back to the
' property's own name and category when no resource is found. PropertyTabLocalized builds this
' list by wrapping each descriptor in a LocalizedPropertyDescriptor, which changes only the
' display name and forwards reading, writing and resetting to the wrapped descriptor. The tab icon
' is decoded from an embedded base64 string each time Bitmap is read.
Imports System
Imports System.Drawing.Drawing2D
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Drawing.Design
Imports System.Windows.Forms.Design
Imports System.ComponentModel
Imports System.Resources

Public Class PropertyGridLocalized
    Inherits PropertyGrid
    Protected Overrides ReadOnly Property DefaultTabType() As Type
        Get
            ' The grid creates its default tab from this type.
            Return GetType(PropertyTabLocalized)
        End Get
    End Property
End Class

Public Class PropertyTabLocalized
    Inherits PropertyTab
    <Browsable(True)> _
    Private img As String = "AAEAAAD/////AQAAAAAAAAAMAgAAAFRTeXN0ZW0uRHJhd2luZywgVmVyc2lvbj0xLjAuMzMwMC4wLCBDdWx0dXJlPW5ldXRyYWwsIFB1YmxpY0tleVRva2VuPWIwM2Y1ZjdmMTFkNTBhM2EFAQAAABVTeXN0ZW0uRHJhd2luZy5CaXRtYXABAAAABERhdGEHAgIAAAAJAwAAAA8DAAAA9gAAAAJCTfYAAAAAAAAANgAAACgAAAAIAAAACAAAAAEAGAAAAAAAAAAAAMQOAADEDgAAAAAAAAAAAAD///////////////////////////////////9ZgABZgADzPz/zPz/zPz9AgP//////////gAD/gAD/AAD/AAD/AACKyub///////+AAACAAAAAAP8AAP8AAP9AgP////////9ZgABZgABz13hz13hz13hAgP//////////gAD/gACA/wCA/wCA/wAA//////////+AAACAAAAAAP8AAP8AAP9AgP////////////////////////////////////8L"

    Public Overloads Overrides Function GetProperties(ByVal component As Object, ByVal attributes() As Attribute) As PropertyDescriptorCollection
        ' The manager looks for resources named after the component's type. When none exist,
        ' GetObject throws, and the catch blocks below fall back to the unlocalized text.
        Dim rm As New ResourceManager(component.GetType())

        Dim cat As String
        Dim i As Integer

        Dim arr() As LocalizedPropertyDescriptor

        Dim localized_name As String

        Dim properties As PropertyDescriptorCollection
        ' Nothing, as passed by the one-argument overload, means no attribute filter.
        If attributes Is Nothing Then
            properties = TypeDescriptor.GetProperties(component)
        Else
            properties = TypeDescriptor.GetProperties(component, attributes)
        End If

        ReDim arr(properties.Count - 1)
        For i = 0 To properties.Count - 1
            Try
                ' A missing key gives Nothing, and a failure such as a non-string resource
                ' rejected by CStr is caught; both lead to the fallback below.
                localized_name = CStr(rm.GetObject(properties(i).Name))
            Catch
                localized_name = Nothing
            End Try


            Try
                ' The category text itself is the resource key, so a property in Data gets
                ' whatever resource is stored under Data.
                cat = CStr(rm.GetObject(properties(i).Category))
            Catch
                cat = Nothing
            End Try

            If localized_name Is Nothing Then
                localized_name = properties(i).Name
            End If
            If cat Is Nothing Then
                cat = properties(i).Category
            End If

            ' CreateProperty copies the descriptor with the new CategoryAttribute taking the place
            ' of the original category; the wrapper then supplies the display name.
            arr(i) = New LocalizedPropertyDescriptor( _
                TypeDescriptor.CreateProperty( _
                    properties(i).ComponentType, _
                    properties(i), _
                    New System.Attribute() { _
                        New CategoryAttribute(cat)}), localized_name)
        Next i

        Return New PropertyDescriptorCollection(arr)

    End Function

    Public Overloads Overrides Function GetProperties(ByVal component As Object) As PropertyDescriptorCollection
        Return GetProperties(component, Nothing)
    End Function

    Overrides ReadOnly Property TabName() As String
        Get
            Return "Properties with localized names"
        End Get
    End Property

    Overrides ReadOnly Property Bitmap() As Bitmap
        Get
            ' The icon is decoded anew on each read and copied into a new Bitmap.
            Dim b As New Bitmap(DeserializeFromBase64Text(Me.img))
            Return b
        End Get
    End Property

    Private Function DeserializeFromBase64Text(ByVal text As String) As Image
        Dim img As Image = Nothing
        Dim textByte() As Byte = Convert.FromBase64String(text)
        ' the serialized bitmap carries a complete BMP file; read it directly
        Dim start As Integer = -1
        ' Scans for the two-byte BMP signature; stopping six bytes from the end keeps the four
        ' size bytes that follow the signature inside the array.
        For i As Integer = 0 To textByte.Length - 6
            If textByte(i) = &H42 AndAlso textByte(i + 1) = &H4D Then
                start = i
                Exit For
            End If
        Next
        If start < 0 Then Return img
        Dim size As Integer = BitConverter.ToInt32(textByte, start + 2)
        ' The file length stored after the signature is used unless it is not positive or runs
        ' past the buffer, in which case the stream covers the rest of the bytes.
        If size <= 0 OrElse size > textByte.Length - start Then size = textByte.Length - start
        Dim m As New System.IO.MemoryStream(textByte, start, size)
        Using source As Image = Image.FromStream(m)
            ' The decoded image is copied so the result no longer depends on the memory stream,
            ' which is closed next.
            img = New Bitmap(source)
        End Using
        m.Close()
        Return img
    End Function
End Class

Public Class LocalizedPropertyDescriptor
    Inherits System.ComponentModel.PropertyDescriptor
    Private basePropertyDescriptor As System.ComponentModel.PropertyDescriptor

    Private pDisplayName As String = ""
    Private localizedDescription As String = ""
    Private pPropertyDescriptor As PropertyDescriptor


    Public Sub New(ByVal propertyDescriptor As PropertyDescriptor, ByVal displayName As String)
        ' The base constructor takes the name and attributes, including the new category, from the
        ' wrapped descriptor.
        MyBase.New(propertyDescriptor)
        Me.pPropertyDescriptor = propertyDescriptor
        Me.pDisplayName = displayName
    End Sub

    ''' <summary>
    ''' Holds the resource text or, failing that, the property name, as chosen in GetProperties.
    ''' </summary>
    Public Overrides ReadOnly Property DisplayName() As String
        Get
            Return pDisplayName
        End Get
    End Property

    Public Overrides Function CanResetValue(ByVal component As Object) As Boolean
        Return pPropertyDescriptor.CanResetValue(component)
    End Function

    Public Overrides ReadOnly Property ComponentType() As Type
        Get
            Return pPropertyDescriptor.ComponentType
        End Get
    End Property

    Public Overrides Function GetValue(ByVal component As Object) As Object
        Return pPropertyDescriptor.GetValue(component)
    End Function

    Public Overrides ReadOnly Property IsReadOnly() As Boolean
        Get
            Return pPropertyDescriptor.IsReadOnly
        End Get
    End Property

    Public Overrides ReadOnly Property PropertyType() As Type
        Get
            Return pPropertyDescriptor.PropertyType
        End Get
    End Property

    Public Overrides Sub ResetValue(ByVal component As Object)
        pPropertyDescriptor.ResetValue(component)
    End Sub

    Public Overrides Sub SetValue(ByVal component As Object, ByVal value As Object)
        pPropertyDescriptor.SetValue(component, value)
    End Sub

    Public Overrides Function ShouldSerializeValue(ByVal component As Object) As Boolean
        Return pPropertyDescriptor.ShouldSerializeValue(component)
    End Function
End Class
