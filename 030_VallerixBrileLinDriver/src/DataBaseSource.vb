' Keeps a process-wide registry of data sources keyed by name, together with the offset, factor
' and unit strings each source exposes through IDataSource. A constructor that takes a name adds
' the instance to the shared dictionary. The Name setter moves the entry to the new key, and
' Dispose removes it, so a name can belong to one registered source at a time. Sources sort by
' name, and ToString returns the name.
Imports System
Imports System.Collections.Generic
Imports System.Collections.ObjectModel
Imports System.Diagnostics

#Region " NameSpace Vallerix.BrileLin.Driver "
''' <summary>
''' XmlInclude lets the XML serializer write and read DataMathSource and DataGatheringSource
''' instances wherever the declared type is this base class.
''' </summary>
<Serializable(), Xml.Serialization.XmlInclude(GetType(DataMathSource)), Xml.Serialization.XmlInclude(GetType(DataGatheringSource))> Public Class DataBaseSource
    Implements IDataSource, IComparable


#Region " Membervariablen "
    Protected _name As String
    Protected _offset As Double
    Protected _factor As Double
    Protected _y_units As String
    Protected _x_units As String

#End Region

#Region " Privat's "

    ''' <summary>
    ''' One dictionary is shared by every instance, so a name taken by any source, of any derived
    ''' type, blocks the same name for all others.
    ''' </summary>
    Private Shared dis As New Vallerix.Collections.ObservableDictionary(Of String, Driver.IDataSource)
    Public Shared ReadOnly Property DataSources() As Vallerix.Collections.ObservableDictionary(Of String, Driver.IDataSource)
        Get
            Return dis
        End Get
    End Property

    Private disposed As Boolean = False

#End Region

#Region " Constructor's "

    ''' <summary>
    ''' The serializer needs a parameterless constructor, and it registers nothing. Such an instance
    ''' enters the dictionary only once Name is set to a non-empty value.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Offset starts at 0.0 here. If the name is already registered, the fields are assigned but
    ''' the instance is never added. The error is traced and an exception is thrown, so a second
    ''' source named "T1" fails while the first stays registered.
    ''' </summary>
    Public Sub New(ByVal source_name As String, ByVal factor As Double, ByVal y_units As String, ByVal x_units As String)
        Me._name = source_name
        Me._offset = 0.0
        Me._factor = factor
        Me._y_units = y_units
        Me._x_units = x_units

        If dis.ContainsKey(source_name) Then
            Vallerix.Diagnostics.Trace.TraceEvent(Me.GetType.FullName, Controller.version, TraceEventType.Error, Controller.baseId + 600, "Can not add DataItem to Collection, name (key) already exists: " & source_name)
            Throw New Exception("Can not add DataItem to Collection, name (key) already exists: " & source_name)
        Else
            dis.Add(source_name, Me)
        End If

    End Sub

    ''' <summary>
    ''' Does the same as the four-argument overload, except that the caller supplies the offset.
    ''' </summary>
    Public Sub New(ByVal source_name As String, ByVal offset As Double, ByVal factor As Double, ByVal y_units As String, ByVal x_units As String)
        Me._name = source_name
        Me._offset = offset
        Me._factor = factor
        Me._y_units = y_units
        Me._x_units = x_units

        If dis.ContainsKey(source_name) Then
            Vallerix.Diagnostics.Trace.TraceEvent(Me.GetType.FullName, Controller.version, TraceEventType.Error, Controller.baseId + 600, "Can not add DataItem to Collection, name (key) already exists: " & source_name)
            Throw New Exception("Can not add DataItem to Collection, name (key) already exists: " & source_name)
        Else
            dis.Add(source_name, Me)
        End If

    End Sub

#End Region

#Region " Properties "

    Public Property Name() As String Implements IDataSource.Name
        Get
            Return Me._name
        End Get
        Set(ByVal Value As String)
            ' The new key is checked before the old one is removed, so renaming to the current
            ' name does nothing. Renaming to a taken name logs and throws while the old entry
            ' stays in place.
            If Value <> Me._name Then
                If dis.ContainsKey(Value) Then
                    Vallerix.Diagnostics.Trace.TraceEvent(Me.GetType.FullName, Controller.version, TraceEventType.Error, Controller.baseId + 600, "Can not add DataSource to Collection, name (key) already exists: " & Value)
                    Throw New Exception("Can not add DataSource to Collection, name (key) already exists: " & Value)
                End If
                If Not IsNothing(Me._name) AndAlso dis.ContainsKey(Me._name) Then
                    dis.Remove(Me._name)
                End If

                ' The hook runs before _name changes and before the new key is added. An override
                ' therefore sees the old name in _name and the new one as its argument.
                Me.OnChange_Name(Value)
                Me._name = Value
                dis.Add(Me._name, Me)
            End If
        End Set
    End Property
    ''' <summary>
    ''' Has an empty body here and exists only so that derived classes can react to a rename.
    ''' </summary>
    Protected Overridable Sub OnChange_Name(ByVal name As String)

    End Sub

    Public Property Offset() As Double Implements IDataSource.Offset
        Get
            Return Me._offset
        End Get
        Set(ByVal Value As Double)
            Me._offset = Value
        End Set
    End Property

    Public Property Factor() As Double Implements IDataSource.Factor
        Get
            Return Me._factor
        End Get
        Set(ByVal Value As Double)
            Me._factor = Value
        End Set
    End Property

    Public Property YUnits() As String Implements IDataSource.YUnits
        Get
            Return Me._y_units
        End Get
        Set(ByVal Value As String)
            Me._y_units = Value
        End Set
    End Property

    Public Property XUnits() As String Implements IDataSource.XUnits
        Get
            Return Me._x_units
        End Get
        Set(ByVal Value As String)
            Me._x_units = Value
        End Set
    End Property

#End Region

#Region " Overrides "


    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
        ' A name comparison is used only when the two types match directly or through one
        ' base-type step. Any other object is compared by its ToString text.
        If (obj.GetType Is Me.GetType Or obj.GetType.BaseType Is Me.GetType Or obj.GetType Is Me.GetType.BaseType Or obj.GetType.BaseType Is Me.GetType.BaseType) AndAlso TypeOf obj Is DataBaseSource Then
            Dim s As DataBaseSource = CType(obj, DataBaseSource)
            ' This is an ordinary string comparison of the names, so "A" against "B" gives a
            ' negative result.
            Return Me._name.CompareTo(s.Name)
        Else
            Return Me.ToString.CompareTo(obj.ToString)
        End If
    End Function

    Public Overrides Function ToString() As String
        Return Name
    End Function

#End Region

#Region " IDisposeable "
    ' Dieser Code wird von Visual Basic hinzugefügt, um das Dispose-Entwurfsmuster korrekt zu implementieren.
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    ' IDisposable
    Private Overloads Sub Dispose(ByVal disposing As Boolean)
        ' The flag makes every Dispose call after the first do nothing.
        If Not Me.disposed Then
            If disposing Then
                ' Removing the current name frees the key, so a new source can register under it
                ' afterwards.
                dis.Remove(Me.Name)
            End If
            Me.disposed = True
        End If
    End Sub

#End Region




End Class
#End Region
