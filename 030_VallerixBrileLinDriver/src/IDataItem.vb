Imports System
Imports System.Drawing

''' <summary>
''' Inherits IDisposable, so whoever creates a data item is responsible for disposing it.
''' </summary>
Public Interface IDataItem
    Inherits IDisposable

    Property Name() As String                'Data item name
    Property Key() As String                 'UI specific key to reference this dataplot
    Property Color() As Color                'Pen color of the plot
    Property DrawTicks() As Boolean          'draw ticks
    Property DrawLines() As Boolean          'draw lines
    Property Thickness() As Single           'Pen thickness of the plot
    Property DrawSpline() As Boolean         'draw with additional splines
    Property Tick() As TickMark              'Tick type
    ReadOnly Property YUnits() As String
    ReadOnly Property XUnits() As String
    Property SortIndex() As Integer
    Property Visible() As Boolean
    ''' <summary>
    ''' Hide and Visible are independent properties, and the interface does not tie one to the
    ''' other.
    ''' </summary>
    Property Hide() As Boolean
    Property SetName() As String
    ''' <summary>
    ''' The points of the plot of the given name.
    ''' </summary>
    Default Property Item(ByVal plot_name As String) As Vallerix.Collections.ObservableCollection(Of PointF)

    'remove all sources
    Sub Clear()

    'update the plot, based on calculation definition
    'by calling calculate on the sources
    ' true verification was successful
    ' false verification could not be performed
    ' all other configuration errors: plot name, path, ...
    Function Calculate(ByVal plot_name As String, Optional ByVal range As Double() = Nothing) As Boolean

End Interface
