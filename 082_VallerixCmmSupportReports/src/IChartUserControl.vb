Imports Vallerix.Cmm.Support.Forms.Charts
Imports System.Drawing

''' <summary>
''' Implemented by report controls that hold a Chart and can also hand it out as an Image.
''' </summary>
Public Interface IChartUserControl
    Property Chart As Chart
    ReadOnly Property Image() As Image
End Interface
