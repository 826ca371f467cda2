Imports System.drawing
Imports System.Xml.Serialization
Imports Vallerix.Collections

''' <summary>
''' A plotted data item keyed by "&lt;set&gt;.&lt;item&gt;" and registered in the shared
''' DataItems dictionary. XmlInclude lets a serializer for this type also handle the two derived
''' types.
''' </summary>
<Serializable()> _
<XmlInclude(GetType(Vallerix.BrileLin.Driver.DataGatheringItem)), XmlInclude(GetType(Vallerix.BrileLin.Driver.DataMathItem))> _
Public Class DataBaseItem : Implements IDataItem, IComparable

#Region "Variables and Properties"

    'item's unique key.
    ' The key is the concatenation of set and item name <set_name>.<item_name> to provide an easy way to indentify a particular
    ' item in a set and also allow one item to be in more than one set. 
    Protected _key As String

    'this collection holds the plotpoints of a particular setname given by the string key.
    Protected WithEvents _plots As New ObservableDictionary(Of String, ObservableCollection(Of PointF))

    'these variables hold what the HMI/plot form dialog-box uses in order to select the item color, lines and ticks.
    Protected _name As String
    Protected _color As Color = Color.Empty
    Protected _thickness As Single = 1.55
    Protected _drawTicks As Boolean = False
    Protected _drawLines As Boolean = True
    Protected _drawSpline As Boolean = False
    Protected _tick As TickMark = TickMark.Dot
    Protected _sort_index As Integer
    Protected _visible As Boolean
    Protected _hide As Boolean
    Protected _set_name As String

    ''' <summary>
    ''' One dictionary shared by every item in the process; this class does no locking around
    ''' it.
    ''' </summary>
    Public Shared ReadOnly Property DataItems() As ObservableDictionary(Of String, IDataItem)
        Get
            Return dis
        End Get
    End Property

    Private Shared dis As New ObservableDictionary(Of String, IDataItem)

    ''' <summary>
    ''' E.g. "Set1" and "Pos" give "Set1.Pos". Dots inside names can collide: ("a.b", "c") and
    ''' ("a", "b.c") both give "a.b.c", and the second item then throws.
    ''' </summary>
    Public Shared Function GetKey(ByVal set_name As String, ByVal item_name As String) As String
        Return set_name & "." & item_name
    End Function

#End Region

#Region "Constructor, Destructor"

    'This constructor is used when want to serialize the item.

    Public Sub New()
        ' This constructor does not register the item; it only enters DataItems once Key is
        ' set.
        MyBase.New()
    End Sub

    Public Sub New(ByVal set_name As String, ByVal source_name As String, ByVal sort_index As Integer, ByVal visible As Boolean, ByVal hide As Boolean, ByVal color As Color)

        'set the item properties, this constructor is used to create
        'a single item previously declared in the dataset.
        _sort_index = sort_index
        _name = source_name
        _set_name = set_name
        _key = GetKey(set_name, _name)
        _visible = visible
        _hide = hide

        'add the item to the queue in order to retrieve the samples from stream.
        If dis.ContainsKey(_key) Then
            ' A duplicate key traces and throws before the colour is set, and the item is not
            ' registered.
            Diagnostics.Trace.TraceEvent(Me.GetType.FullName, Controller.version, TraceEventType.Error, Controller.baseId + 600, "Can not add DataItem to Collection, name (key) already exists: " & _key)
            Throw New Exception("Can not add DataItem to Collection, name (key) already exists: " & _key)
        Else
            dis.Add(Key, Me)
        End If

        _color = color

        If _color = Color.Empty Then
            ' An empty colour is replaced by the palette entry for the sort index.
            _color = Me.GetDefaultColor(_sort_index)
        End If

    End Sub

#End Region

#Region "Properties"

    Public Property Key() As String Implements IDataItem.Key
        Get
            Return _key
        End Get
        Set(ByVal value As String)

            'to change/update the key it is necessary to remove and add the item to main queue
            'and update the queuekey of the subitems

            If value <> _key Then

                If dis.ContainsKey(value) Then
                    Diagnostics.Trace.TraceEvent(Me.GetType.FullName, Controller.version, TraceEventType.Error, Controller.baseId + 600, "Can not add DataItem to Collection, name (key) already exists: " & value)
                    Throw New Exception("Can not add DataItem to Collection, name (key) already exists: " & value)
                End If

                If _key IsNot Nothing Then

                    If dis.ContainsKey(_key) Then
                        dis.Remove(_key)
                    End If

                End If

                OnChange_Key(value)
                _key = value

                dis.Add(_key, Me)

            End If
        End Set
    End Property

    Public Property Name() As String Implements IDataItem.Name
        Get
            Return _name
        End Get
        Set(ByVal value As String)
            _name = value
        End Set
    End Property

    ''' <summary>
    ''' Not serialized directly; ColorName carries it. Reading an empty colour fills in the
    ''' palette default.
    ''' </summary>
    <XmlIgnore()> Public Property Color() As Color Implements IDataItem.Color
        Get
            If _color = Color.Empty Then
                _color = Me.GetDefaultColor(_sort_index)
            End If
            Return _color
        End Get
        Set(ByVal value As Color)
            _color = value
        End Set
    End Property

    Public Property ColorName() As String
        Get
            Return Color.Name
        End Get
        Set(ByVal value As String)
            ' Only named colours round-trip. FromName with an unknown name gives a colour
            ' whose ARGB value is zero, and that colour is not Color.Empty, so the default is
            ' not reapplied.
            Color = System.Drawing.Color.FromName(value)
        End Set
    End Property

    Public Property DrawTicks() As Boolean Implements IDataItem.DrawTicks
        Get
            Return _drawTicks
        End Get
        Set(ByVal value As Boolean)
            _drawTicks = value
        End Set
    End Property

    Public Property DrawLines() As Boolean Implements IDataItem.DrawLines
        Get
            Return _drawLines
        End Get
        Set(ByVal value As Boolean)
            _drawLines = value
        End Set
    End Property

    Public Property Thickness() As Single Implements IDataItem.Thickness
        Get
            Return _thickness
        End Get
        Set(ByVal value As Single)
            _thickness = value
        End Set
    End Property

    Public Property DrawSpline() As Boolean Implements IDataItem.DrawSpline
        Get
            Return _drawSpline
        End Get
        Set(ByVal value As Boolean)
            _drawSpline = value
        End Set
    End Property

    Public Property Tick() As TickMark Implements IDataItem.Tick
        Get
            Return _tick
        End Get
        Set(ByVal value As TickMark)
            _tick = value
        End Set
    End Property

    <XmlIgnore()> Public ReadOnly Property YUnits() As String Implements IDataItem.YUnits
        Get
            ' Units come from the data source registered under Name; an empty string is
            ' returned when there is none.
            If DataBaseSource.DataSources.ContainsKey(Name) Then
                Return DataBaseSource.DataSources(Name).YUnits
            End If
            Return ""
        End Get
    End Property

    <XmlIgnore()> Public ReadOnly Property XUnits() As String Implements IDataItem.XUnits
        Get
            If DataBaseSource.DataSources.ContainsKey(Name) Then
                Return DataBaseSource.DataSources(Name).XUnits
            End If
            Return ""
        End Get
    End Property

    ''' <summary>
    ''' index used to sort the items.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SortIndex() As Integer Implements IDataItem.SortIndex
        Get
            Return _sort_index
        End Get
        Set(ByVal value As Integer)
            _sort_index = value
        End Set
    End Property

    ''' <summary>
    ''' Hide in the HMI
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Hide() As Boolean Implements IDataItem.Hide
        Get
            Return _hide
        End Get
        Set(ByVal value As Boolean)
            _hide = value
        End Set
    End Property

    ''' <summary>
    ''' A list is not visible unless you choose to see/use it.
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property Visible() As Boolean Implements IDataItem.Visible
        Get
            Return _visible
        End Get
        Set(ByVal value As Boolean)
            _visible = value
        End Set
    End Property

    ''' <summary>
    ''' Gets or Sets the name of the object set
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property SetName() As String Implements IDataItem.SetName
        Get
            Return _set_name
        End Get
        Set(ByVal value As String)
            _set_name = value
        End Set
    End Property

#End Region

#Region "Functions and Subs"

    Protected Overridable Sub OnChange_Key(ByVal key As String)

    End Sub

    ''' <summary>
    ''' Returns or Modifies the Plot of a given name 
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Default Public Property Item(ByVal plot_name As String) As ObservableCollection(Of System.Drawing.PointF) Implements IDataItem.Item
        Get
            Dim p As ObservableCollection(Of PointF) = Nothing
            ' Reading an unknown plot name creates and stores an empty series, so a read can
            ' add an entry.
            If _plots.ContainsKey(plot_name) Then
                p = _plots.Item(plot_name)
            Else
                p = New ObservableCollection(Of PointF)
                _plots.Add(plot_name, p)
            End If
            Return p
        End Get
        Set(ByVal value As ObservableCollection(Of System.Drawing.PointF))
            If _plots.ContainsKey(plot_name) Then
                _plots.Item(plot_name) = value
            Else
                _plots.Add(plot_name, value)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Clear selected points in the queues
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub Clear() Implements IDataItem.Clear
        ' Removes every series, not only their points.
        _plots.Clear()
    End Sub

    Private Sub DataBaseItem_KeyAdded(ByVal sender As Object, ByVal e As Vallerix.Collections.KeyEventArgs(Of String, Vallerix.Collections.ObservableCollection(Of System.Drawing.PointF))) Handles _plots.KeyAdded

    End Sub

    Private Sub DataBaseItem_KeyModified(ByVal sender As Object, ByVal e As Vallerix.Collections.KeyModifiedEventArgs(Of String, Vallerix.Collections.ObservableCollection(Of System.Drawing.PointF))) Handles _plots.KeyModified

    End Sub

    ''' <summary>
    '''     Computes or updates the values of a variable of data stream.
    ''' </summary>
    ''' <param name="plot_name"> the name of the variable to be calculated/updated.</param>
    ''' <param name="range"> 
    ''' array of two doubles with the time range that needs to be calculated. When null 
    ''' or empty, the Computed variable 'w' is a single point or difference. e.g. if np=500 => 1.3 to 1.304ms if len of FIFO is 1
    ''' </param>
    ''' <returns>true when successful otherwise false </returns>
    ''' <remarks></remarks>
    Public Overridable Function Calculate(ByVal plot_name As String, Optional ByVal range() As Double = Nothing) As Boolean Implements IDataItem.Calculate

        ' Base version does no work and always reports success; derived items override it.
        Return True

    End Function

    ''' <summary>
    ''' Gets the default color based on number parameter not module-256
    ''' </summary>
    ''' <param name="number">Value between 0 and 15</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetDefaultColor(ByVal number As Integer) As Color

        ' And 15 keeps the low four bits, so every input maps to 0 to 15 and Case Else is
        ' never reached. E.g. 17 gives DarkBlue, and -1 gives DarkCyan.
        Select Case CInt(number) And 15
            Case 0
                Return Color.MediumSlateBlue
            Case 1
                Return Color.DarkBlue
            Case 2
                Return Color.Magenta
            Case 3
                Return Color.Red
            Case 4
                Return Color.Teal
            Case 5
                Return Color.Green
            Case 6
                Return Color.DarkOrange
            Case 7
                Return Color.LightGreen
            Case 8
                Return Color.Blue
            Case 9
                Return Color.Turquoise
            Case 10
                Return Color.Brown
            Case 11
                Return Color.OrangeRed
            Case 12
                Return Color.Khaki
            Case 13
                Return Color.LightBlue
            Case 14
                Return Color.YellowGreen
            Case 15
                Return Color.DarkCyan
            Case Else
                Return Color.Empty
        End Select

    End Function

    Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo

        Dim value As DataBaseItem

        ' Items of the same type, or one inheritance level apart, compare by SortIndex, and
        ' equal indexes compare equal. Anything else compares by its ToString text.
        If obj.GetType Is Me.GetType Or obj.GetType.BaseType Is Me.GetType Or obj.GetType Is Me.GetType.BaseType Or obj.GetType.BaseType Is Me.GetType.BaseType Then
            value = DirectCast(obj, DataBaseItem)
            Return Me._sort_index.CompareTo(value.SortIndex)
        Else
            Return Me.ToString().CompareTo(obj.ToString)
        End If

    End Function

    Public Overrides Function ToString() As String
        ' E.g. name "Pos" with sort index 3 gives "Pos(3)".
        Return Me._name & "(" & Me._sort_index & ")"
    End Function

#End Region

#Region "Destructors"

    Dim disposed As Boolean = False

    ''' <summary>
    ''' Removes the item from DataItems so its key can be used again. Later calls do nothing.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Take yourself off the Finalization queue 
        ' to prevent finalization code for this object
        ' from executing a second time.
        GC.SuppressFinalize(Me)
    End Sub

    Private Sub Dispose(ByVal disposing As Boolean)

        If Not Me.disposed Then
            If disposing Then
                ' Release other disposable objects owned 
                ' by this object. These objects can hold 
                ' references and prevent GC from reclamation.
                Me._plots.Clear()
                dis.Remove(Key)
            End If

            Me.disposed = True
        End If

    End Sub
#End Region

End Class
