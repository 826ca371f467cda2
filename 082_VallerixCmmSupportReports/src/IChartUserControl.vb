Imports Vallerix.Cmm.Support.Forms.Charts
Imports System.Drawing

''' <summary>
''' Implemented by report controls that hold a chart (080's LineChart) and can also hand it out as an Image.
''' </summary>
Public Interface IChartUserControl
    Property Chart As Vallerix.Cmm.Support.Forms.LineChart
    ReadOnly Property Image() As Image
End Interface
