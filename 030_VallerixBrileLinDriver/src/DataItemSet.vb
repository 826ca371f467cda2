' Groups plot items under a named set and keeps each set in a shared registry keyed by name;
' building a set replaces any registered set of that name. The Add overloads that take source
' settings first create or update a source in DataBaseSource.DataSources, then find or create the
' matching item. They look in this set, then in the shared DataBaseItem.DataItems, then build a
' new item, stored under the key DataBaseItem.GetKey makes from the set name and source name. Plot
' settings raise change events, and Dispose disposes the items, empties the set and unregisters
' it.
Imports System.Drawing
Imports Vallerix.Diagnostics
Imports Vallerix.Collections
Imports System.Collections.Generic

''' <summary>
''' A helper class to regard a set of items as one class. 
''' </summary>
''' <remarks></remarks>
Public Class DataItemSet
    Inherits ObservableDictionary(Of String, IDataItem)
    Implements IDisposable

    ''' <summary>
    ''' Shared by all sets. The constructor registers each new set here and Dispose removes it, so
    ''' Create, AddItem, RemoveItem and Exists find the set most recently built under a name until
    ''' it is disposed.
    ''' </summary>
    Private Shared _dataItemSets As New DataItemSetDictionary

    Private _name As String
    Private _plotTime As Double
    ''' <summary>
    ''' Samples starts at 1024, while time, sample rate, plot conditions and rollover start at their
    ''' type defaults until set.
    ''' </summary>
    Private _plotSamples As Integer = 1024
    Private _plotSampleRate As Double
    Private _plotType As PlotTypes
    Private _start_condition As String
    Private _stop_condition As String
    Private _rollover As Boolean

    Public Shared ReadOnly Property DataItemSets As DataItemSetDictionary
        Get
            Return _dataItemSets
        End Get
    End Property

    Public Shared Function Create(set_name As String) As DataItemSet
        ' For an existing set this also resets its plot type to FIXED_TIME.
        Return Create(set_name, PlotTypes.FIXED_TIME)
    End Function

    Public Shared Function Create(set_name As String, plottype As PlotTypes) As DataItemSet
        Dim set_ As DataItemSet
        ' An existing set is reused with its items kept, and assigning PlotType raises
        ' PlotType_Changed only if the type differs. Otherwise the constructor builds and
        ' registers a new set.
        If DataItemSets.ContainsKey(set_name) Then
            set_ = DataItemSets(set_name)
            set_.PlotType = plottype
        Else
            set_ = New DataItemSet(set_name, plottype)
        End If
        Return set_
    End Function

    Public Shared Sub AddItem(set_name As String, source_name As String, sortIndex As Integer, _
                              visible As Boolean, hide As Boolean, ByVal color As Color)
        Dim itemSet As DataItemSet = Nothing
        If DataItemSets.ContainsKey(set_name) Then
            itemSet = DataItemSets(set_name)
        Else
            ' An unknown set name is only traced as a warning, so nothing is added and no
            ' exception reaches the caller.
            Trace.TraceEvent(GetType(DataItemSet).FullName, _
                             Controller.version, _
                             TraceEventType.Warning, _
                             Controller.baseId + 600, _
                             "DataItemSet_AddItem() DataItemSet with name: " & _
                             set_name & " does not exist")
        End If
        If itemSet IsNot Nothing Then
            ' Goes through the instance Add, which reuses the source's registered settings or
            ' drops the item when the source is unknown.
            itemSet.Add(source_name, sortIndex, visible, hide, color)
        End If
    End Sub

    ''' <summary>
    ''' Unknown set names are traced as warnings and Nothing item names are skipped, so neither case
    ''' reaches Remove.
    ''' </summary>
    Public Shared Sub RemoveItem(set_name As String, item_name As String)
        Dim itemSet As DataItemSet = Nothing
        If DataItemSets.ContainsKey(set_name) Then
            itemSet = DataItemSets(set_name)
        Else
            Trace.TraceEvent(GetType(DataItemSet).FullName, _
                             Controller.version, _
                             TraceEventType.Warning, _
                             Controller.baseId + 600, _
                             "DataItemSet_RemoveItem() DataItemSet with name: " & _
                             set_name & " does not exist")
        End If
        If itemSet IsNot Nothing Then
            If Not item_name Is Nothing Then
                itemSet.Remove(item_name)
            End If
        End If
    End Sub

    ''' <summary>
    ''' True only for a set currently registered, so a replaced or disposed set is not found even
    ''' while its object is still in use.
    ''' </summary>
    Public Shared Function Exists(set_name As String) As Boolean
        Return DataItemSets.ContainsKey(set_name)
    End Function

    Public Sub New(name As String)
        Me.New(name, PlotTypes.FIXED_TIME)
    End Sub

    Public Sub New(name As String, plottype As PlotTypes)
        ' A set already registered under this name is dropped from the registry without being
        ' disposed, and it keeps its items. Because Dispose checks identity, disposing that old
        ' set later leaves this new set registered.
        If _dataItemSets.ContainsKey(name) Then
            _dataItemSets.Remove(name)
        End If
        _name = name
        _plotType = plottype
        ' Registration happens in the constructor itself, so sets built directly with New, not
        ' only through Create, appear in DataItemSets.
        _dataItemSets.Add(name, Me)
    End Sub

    Public ReadOnly Property Name As String
        Get
            Return _name
        End Get
    End Property

    Public Property Time As Double
        Get
            Return _plotTime
        End Get
        Set(ByVal value As Double)
            ' Time, Samples, SampleRate and PlotType raise their event only when the value
            ' actually changes.
            If _plotTime <> value Then
                _plotTime = value
                RaiseEvent Time_Changed(Me, New TimeEventArgs(_plotTime))
            End If
        End Set
    End Property

    Public Property Samples As Integer
        Get
            Return _plotSamples
        End Get
        Set(ByVal value As Integer)
            If _plotSamples <> value Then
                _plotSamples = value
                RaiseEvent Samples_Changed(Me, New SamplesEventArgs(_plotSamples))
            End If
        End Set
    End Property

    Public Property SampleRate As Double
        Get
            Return _plotSampleRate
        End Get
        Set(ByVal value As Double)
            If _plotSampleRate <> value Then
                _plotSampleRate = value
                ' Sample-rate changes reuse TimeEventArgs, so handlers read the rate from its Time
                ' property.
                RaiseEvent SampleRate_Changed(Me, New TimeEventArgs(_plotSampleRate))
            End If
        End Set
    End Property

    Public Property PlotType As PlotTypes
        Get
            Return _plotType
        End Get
        Set(ByVal value As PlotTypes)
            If _plotType <> value Then
                _plotType = value
                RaiseEvent PlotType_Changed(Me, New PlotTypeEventArgs(_plotType))
            End If
        End Set
    End Property

    Public Property Start_Condition As String
        Get
            Return _start_condition
        End Get
        Set(ByVal value As String)
            ' Start_Condition, Stop_Condition and Rollover raise their events on every assignment,
            ' even when the value is unchanged.
            _start_condition = value
            RaiseEvent StartCondition_Changed(Me, New TextEventArgs(_start_condition))
        End Set
    End Property

    Public Property Stop_Condition As String
        Get
            Return _stop_condition
        End Get
        Set(ByVal value As String)
            _stop_condition = value
            RaiseEvent StopCondition_Changed(Me, New TextEventArgs(_stop_condition))
        End Set
    End Property

    Public Property Rollover As Boolean
        Get
            Return _rollover
        End Get
        Set(ByVal value As Boolean)
            _rollover = value
            RaiseEvent Rollover_Changed(Me, New BooleanEventArgs(_rollover))
        End Set
    End Property

    ''' <summary>
    ''' Re-adds the item for a source already in the shared registry. It feeds the source's own
    ''' stored settings back through the matching typed path, so only sortIndex, visibility, hide
    ''' and color change here. The type tests are exact, so any other class, subclasses included,
    ''' takes the plain DataBaseSource path. A Nothing or unregistered name instead disposes any
    ''' shared item under this set's key and removes it from the set.
    ''' </summary>
    Public Sub Add(ByRef source_name As String, sortIndex As Integer, visible As Boolean, hide As Boolean, ByVal color As Color)
        Dim source As IDataSource = Nothing
        '' gibt es den Source schon, oder muss ich Ihn anlegen:
        Dim add_source As Boolean = False
        If Not source_name Is Nothing Then
            If DataBaseSource.DataSources.ContainsKey(source_name) Then
                source = DataBaseSource.DataSources(source_name)
                If source.GetType Is GetType(DataGatheringSource) Then
                    Dim dgsource As DataGatheringSource = Nothing
                    dgsource = CType(source, DataGatheringSource)
                    With dgsource
                        ' Re-assigning the same PmacAddress recomputes DGAddress. The item step
                        ' throws if an item of another type already uses the key.
                        AddDataGatheringSource(.Name, .PmacAddress, .Offset, .Factor, .YUnits, .XUnits)
                        AddDataGatheringItem(.Name, sortIndex, visible, hide, color)
                    End With
                ElseIf source.GetType Is GetType(DataMathSource) Then
                    Dim dmsource As DataMathSource = Nothing
                    dmsource = CType(source, DataMathSource)
                    With dmsource
                        ' Routes through the private full overload so the stored operation,
                        ' operands, constant and Inverted flag are kept.
                        Add(.Name, _
                            .Operation, _
                            .F1name, _
                            .F2name, _
                            .C, _
                            .Offset, _
                            .Factor, _
                            .YUnits, _
                            .XUnits, _
                            .Inverted, _
                            sortIndex, _
                            visible, _
                            hide, _
                            color)
                    End With
                Else
                    With source
                        ' Plain sources only have scaling and units to carry over.
                        AddDataBaseSource(.Name, .Offset, .Factor, .YUnits, .XUnits)
                        AddDataBaseItem(.Name, sortIndex, visible, hide, color)
                    End With
                End If
            Else
                add_source = True
            End If
        Else
            add_source = True
        End If
        If add_source Then
            Dim item As IDataItem = Nothing
            ' Uses the same key form as the item lookups below, so the disposed item is the one
            ' this set would hold for source_name.
            Dim key As String = DataBaseItem.GetKey(Name, source_name)
            If DataBaseItem.DataItems.ContainsKey(key) Then
                item = DataBaseItem.DataItems(key)
                ' The shared item is disposed even when this set does not contain it, and Remove
                ' then runs whether or not one was found.
                item.Dispose()
            End If
            Remove(source_name)
        End If
    End Sub

    ''' <summary>
    ''' Factor arrives as Single and is widened to Double for the source.
    ''' </summary>
    Public Function Add(ByVal source_name As String, _
                        ByVal offset As Double, _
                        ByVal factor As Single, _
                        ByVal y_units As String, _
                        ByVal x_units As String, _
                        ByVal sortIndex As Integer, _
                        ByVal visible As Boolean, _
                        ByVal hide As Boolean, _
                        ByVal color As Color) As IDataItem
        AddDataBaseSource(source_name, offset, factor, y_units, x_units)
        Return AddDataBaseItem(source_name, sortIndex, visible, hide, color)
    End Function

    Public Function Add(ByVal source_name As String, _
                        ByVal pmacaddress As MemoryPmacAddress, _
                        ByVal offset As Double, _
                        ByVal factor As Single, _
                        ByVal y_units As String, _
                        ByVal x_units As String, _
                        ByVal sortIndex As Integer, _
                        ByVal visible As Boolean, _
                        ByVal hide As Boolean, _
                        ByVal color As Color) As IDataItem
        ' Throws if source_name already names a source or an item of a different type.
        AddDataGatheringSource(source_name, pmacaddress, offset, factor, y_units, x_units)
        Return AddDataGatheringItem(source_name, sortIndex, visible, hide, color)
    End Function

    Public Function Add(ByVal source_name As String, _
                        ByVal c As Double, _
                        ByVal offset As Double, _
                        ByVal factor As Double, _
                        ByVal y_units As String, _
                        ByVal x_units As String, _
                        ByVal sortIndex As Integer, _
                        ByVal visible As Boolean, _
                        ByVal hide As Boolean, _
                        ByVal color As Color) As IDataItem
        ' Builds a math source holding only a constant, with operation None and no operand names.
        Return Add(source_name, DataMathOperations.None, Nothing, Nothing, c, offset, factor, y_units, x_units, False, sortIndex, visible, hide, color)
    End Function

    ''' <summary>
    ''' This overload and the next have the same parameter types in a different order. Putting
    ''' f1name before c builds a non-inverted source, and putting c before f1name builds an inverted
    ''' one.
    ''' </summary>
    Public Function Add(ByVal source_name As String, _
                        ByVal operation As DataMathOperations, _
                        ByVal f1name As String, _
                        ByVal c As Double, _
                        ByVal offset As Double, _
                        ByVal factor As Double, _
                        ByVal y_units As String, _
                        ByVal x_units As String, _
                        ByVal sortIndex As Integer, _
                        ByVal visible As Boolean, _
                        ByVal hide As Boolean, _
                        ByVal color As Color) As IDataItem
        Return Add(source_name, operation, f1name, Nothing, c, offset, factor, y_units, x_units, False, sortIndex, visible, hide, color)
    End Function

    Public Function Add(ByVal source_name As String, _
                        ByVal operation As DataMathOperations, _
                        ByVal c As Double, _
                        ByVal f1name As String, _
                        ByVal offset As Double, _
                        ByVal factor As Double, _
                        ByVal y_units As String, _
                        ByVal x_units As String, _
                        ByVal sortIndex As Integer, _
                        ByVal visible As Boolean, _
                        ByVal hide As Boolean, _
                        ByVal color As Color) As IDataItem
        ' The only difference from the previous overload is that Inverted is True.
        Return Add(source_name, operation, f1name, Nothing, c, offset, factor, y_units, x_units, True, sortIndex, visible, hide, color)
    End Function

    Public Function Add(ByVal source_name As String, _
                        ByVal operation As DataMathOperations, _
                        ByVal f1name As String, _
                        ByVal f2name As String, _
                        ByVal offset As Double, _
                        ByVal factor As Double, _
                        ByVal y_units As String, _
                        ByVal x_units As String, _
                        ByVal sortIndex As Integer, _
                        ByVal visible As Boolean, _
                        ByVal hide As Boolean, _
                        ByVal color As Color) As IDataItem
        ' Two operands and no constant, so c is 0.
        Return Add(source_name, operation, f1name, f2name, 0.0, offset, factor, y_units, x_units, False, sortIndex, visible, hide, color)
    End Function

    ''' <summary>
    ''' Every math overload ends here, and inverted is True only when reached through the
    ''' c-before-f1name overload or a re-add.
    ''' </summary>
    Private Function Add(ByVal source_name As String, _
                         ByVal operation As DataMathOperations, _
                         ByVal f1name As String, _
                         ByVal f2name As String, _
                         ByVal c As Double, _
                         ByVal offset As Double, _
                         ByVal factor As Double, _
                         ByVal y_units As String, _
                         ByVal x_units As String, _
                         ByVal inverted As Boolean, _
                         ByVal sortIndex As Integer, _
                         ByVal visible As Boolean, _
                         ByVal hide As Boolean, _
                         ByVal color As Color) As IDataItem
        AddDataMathSource(source_name, operation, f1name, f2name, c, offset, factor, y_units, x_units, inverted)
        Return AddDataMathItem(source_name, sortIndex, visible, hide, color)
    End Function

    Public Sub AddDataBaseSource(ByVal source_name As String, _
                                 ByVal factor As Double, _
                                 ByVal y_units As String, _
                                 ByVal x_units As String)
        ' Offset defaults to 0 in this overload, and the gathering and math variants below do the
        ' same.
        AddDataBaseSource(source_name, 0.0, factor, y_units, x_units)
    End Sub

    Public Sub AddDataBaseSource(ByVal source_name As String, _
                                 ByVal offset As Double, _
                                 ByVal factor As Double, _
                                 ByVal y_units As String, _
                                 ByVal x_units As String)
        Dim source As IDataSource = Nothing
        '' gibt es den Source schon, oder muss ich Ihn anlegen:
        If DataBaseSource.DataSources.ContainsKey(source_name) Then
            source = DataBaseSource.DataSources(source_name)
        End If
        ' An existing source of any type is updated in place. The gathering and math variants
        ' instead throw when the registered source has another type.
        If source Is Nothing Then
            source = New DataBaseSource(source_name, offset, factor, y_units, x_units)
        Else
            source.Offset = offset
            source.Factor = factor
            source.YUnits = y_units
            source.XUnits = x_units
        End If
    End Sub


    Public Sub AddDataGatheringSource(ByVal source_name As String, _
                                      ByVal pmacaddress As MemoryPmacAddress, _
                                      ByVal factor As Double, _
                                      ByVal y_units As String, _
                                      ByVal x_units As String)
        AddDataGatheringSource(source_name, pmacaddress, 0.0, factor, y_units, x_units)
    End Sub

    Public Sub AddDataGatheringSource(ByVal source_name As String, _
                                      ByVal pmacaddress As MemoryPmacAddress, _
                                      ByVal offset As Double, _
                                      ByVal factor As Double, _
                                      ByVal y_units As String, _
                                      ByVal x_units As String)
        Dim source As IDataSource = Nothing
        Dim gathering_source As DataGatheringSource = Nothing
        '' gibt es den Source schon, oder muss ich Ihn anlegen:
        If DataBaseSource.DataSources.ContainsKey(source_name) Then
            source = DataBaseSource.DataSources(source_name)
            ' The type test is exact, so a subclass of DataGatheringSource counts as another type
            ' and throws.
            If source.GetType Is GetType(DataGatheringSource) Then
                gathering_source = source
            Else
                Throw New Exception("DataSource '" & source_name _
                    & "' can not be added to DataItemSet '" _
                    & Name & "' because it already exist and " _
                    & "is not of the type DataGatheringSource")
            End If
        End If
        If gathering_source Is Nothing Then
            ' A new source receives the address in its constructor, which derives DGAddress there.
            gathering_source = New DataGatheringSource(source_name, pmacaddress, offset, factor, y_units, x_units)
        Else
            ' Setting PmacAddress also recomputes the source's DGAddress.
            gathering_source.PmacAddress = pmacaddress
            gathering_source.Offset = offset
            gathering_source.Factor = factor
            gathering_source.YUnits = y_units
            gathering_source.XUnits = x_units
        End If
    End Sub

    Public Sub AddDataMathSource(ByVal source_name As String, _
                                 ByVal operation As DataMathOperations, _
                                 ByVal f1name As String, _
                                  ByVal f2name As String, _
                                  ByVal c As Double, _
                                  ByVal factor As Double, _
                                  ByVal y_units As String, _
                                  ByVal x_units As String, _
                                  ByVal inverted As Boolean)
        AddDataMathSource(source_name, operation, f1name, f2name, c, 0.0, factor, y_units, x_units, inverted)
    End Sub

    Public Sub AddDataMathSource(ByVal source_name As String, _
                                 ByVal operation As DataMathOperations, _
                                 ByVal f1name As String, _
                                  ByVal f2name As String, _
                                  ByVal c As Double, _
                                  ByVal offset As Double, _
                                  ByVal factor As Double, _
                                  ByVal y_units As String, _
                                  ByVal x_units As String, _
                                  ByVal inverted As Boolean)
        Dim source As IDataSource = Nothing
        Dim mathSource As DataMathSource = Nothing
        If DataBaseSource.DataSources.ContainsKey(source_name) Then
            source = DataBaseSource.DataSources(source_name)
            If source.GetType Is GetType(DataMathSource) Then
                mathSource = source
            Else
                Throw New Exception("DataSource '" & source_name _
                    & "' can not be added to DataItemSet '" _
                    & Name & "' because it already exist and " _
                    & "is not of the type DataMathSource")
            End If
        End If
        ' The constructor takes neither c nor inverted, so every field is assigned in the block
        ' below for both new and existing sources.
        If mathSource Is Nothing Then
            mathSource = New DataMathSource(source_name, operation, f1name, f2name, offset, factor, y_units, x_units)
        End If
        With mathSource
            .Operation = operation
            .F1name = f1name
            .F2name = f2name
            .C = c
            .Offset = offset
            .Factor = factor
            .YUnits = y_units
            .XUnits = x_units
            .Inverted = inverted
        End With
    End Sub

    ''' <summary>
    ''' Add a DataItem into the DataDbaseItemSet if not already in. The item is created from data
    ''' from the appropriate Variable or Channel. The DataItem will update itself, if the value
    ''' of the Variable or Channel changes.
    ''' </summary>
    ''' <param name="source_name"></param>
    ''' <param name="sortIndex"></param>
    ''' <param name="visible"></param>
    ''' <param name="hide"></param>
    ''' <param name="color"></param>
    ''' <remarks></remarks>
    Private Function AddDataBaseItem(ByVal source_name As String, ByVal sortIndex As Integer, ByVal visible As Boolean, ByVal hide As Boolean, ByVal color As Color) As IDataItem
        Dim item As IDataItem = Nothing
        Dim key As String = DataBaseItem.GetKey(Name, source_name)
        ' Lookup is by the composite key rather than source_name, because the set stores its items
        ' under GetKey keys.
        If ContainsKey(key) Then
            item = Me(key)
        End If
        If item Is Nothing Then
            ' if item with name <key> in set then return this item
            ' else if item with name <key> in DataDatabase: get it from there
            ' else create a new one from the scratch
            If DataBaseItem.DataItems.ContainsKey(key) Then
                item = DataBaseItem.DataItems(key)
            Else
                item = New DataBaseItem(Name, source_name, sortIndex, visible, hide, color)
            End If
            MyBase.Add(key, item)
        End If
        item.SortIndex = sortIndex
        item.Visible = visible
        item.Hide = hide
        item.Color = color
        Return item
    End Function

    ''' <summary>
    ''' Add a DataGatheringItem into the DataGatheringItemSet if not already in. The item is
    ''' created from data from the appropriate Variable or Channel. The DataItem will update
    ''' itself, if the value of the Variable or Channel changes.
    ''' </summary>
    ''' <param name="source_name"></param>
    ''' <param name="sortIndex"></param>
    ''' <param name="visible"></param>
    ''' <param name="hide"></param>
    ''' <param name="color"></param>
    ''' <remarks></remarks>
    Private Function AddDataGatheringItem(ByVal source_name As String, ByVal sortIndex As Integer, ByVal visible As Boolean, ByVal hide As Boolean, ByVal color As Color) As IDataItem
        Dim dgItem As DataGatheringItem = Nothing
        Dim item As IDataItem = Nothing
        Dim key As String = DataBaseItem.GetKey(Name, source_name)
        If ContainsKey(key) Then
            item = Me(key)
        End If
        If item Is Nothing Then
            ' if item with name <key> in set then return this item
            ' else if item with name <key> in DataDatabase: get it from there
            ' else create a new one from the scratch
            If DataBaseItem.DataItems.ContainsKey(key) Then
                item = DataBaseItem.DataItems(key)
            Else
                item = New DataGatheringItem(Name, source_name, sortIndex, visible, hide, color)
            End If
            MyBase.Add(key, item)
        End If
        If item.GetType Is GetType(DataGatheringItem) Then
            dgItem = CType(item, DataGatheringItem)
        Else
            Throw New Exception("DataItem '" & source_name _
                & "' can not be added to DataItemSet '" _
                & Name & "' because it already exist and " _
                & "is not of the type DataGatheringItem")
        End If
        item.SortIndex = sortIndex
        item.Visible = visible
        item.Hide = hide
        item.Color = color
        Return item
    End Function

    ''' <summary>
    ''' Add a DataMathItem into the DataItemSet if not already in. The item is
    ''' created from data from the appropriate Variable or Channel. The DataItem will update
    ''' itself, if the value of the Variable or Channel changes.
    ''' </summary>
    ''' <param name="source_name"></param>
    ''' <param name="sortIndex"></param>
    ''' <param name="visible"></param>
    ''' <param name="hide"></param>
    ''' <param name="color"></param>
    ''' <remarks></remarks>
    Private Function AddDataMathItem(ByVal source_name As String, ByVal sortIndex As Integer, ByVal visible As Boolean, ByVal hide As Boolean, ByVal color As Color) As IDataItem
        Dim dmItem As DataMathItem = Nothing
        Dim item As IDataItem = Nothing
        Dim key As String = DataBaseItem.GetKey(Name, source_name)
        If ContainsKey(key) Then
            item = Me(key)
        End If
        If item Is Nothing Then
            ' if item with name <key> in set then return this item
            ' else if item with name <key> in DataDatabase: get it from there
            ' else create a new one from the scratch
            If DataBaseItem.DataItems.ContainsKey(key) Then
                item = DataBaseItem.DataItems(key)
            Else
                item = New DataMathItem(Name, source_name, sortIndex, visible, hide, color)
            End If
            MyBase.Add(key, item)
        End If
        If item.GetType Is GetType(DataMathItem) Then
            dmItem = CType(item, DataMathItem)
        Else
            Throw New Exception("DataItem '" & source_name _
                & "' can not be added to DataItemSet '" _
                & Name & "' because it already exist and " _
                & "is not of the type DataMathItem")
        End If
        item.SortIndex = sortIndex
        item.Visible = visible
        item.Hide = hide
        item.Color = color
        Return item
    End Function

    ''' <summary>
    ''' Takes the source name and builds the key itself. An absent key is ignored, and the removed
    ''' item is not disposed.
    ''' </summary>
    Public Sub Remove(ByVal item_name As String)
        Dim key As String = Nothing
        key = DataBaseItem.GetKey(Name, item_name)
        If ContainsKey(key) Then
            MyBase.Remove(key)
        End If
    End Sub

    ''' <summary>
    ''' Gives the set name, so the set shows by name wherever it is rendered as text.
    ''' </summary>
    Overrides Function ToString() As String
        Return Name
    End Function

#Region "IDisposable Support"
    Private disposed As Boolean

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Do not change this code. Put cleanup code in Dispose(disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Private Sub Dispose(disposing As Boolean)
        ' Runs once: the flag set below makes later calls do nothing, and it is set even when
        ' disposing is False.
        If Not Me.disposed Then
            If disposing Then
                ' dispose of all child items
                For Each item As IDataItem In MyBase.Values
                    item.Dispose()
                Next
                MyBase.Clear()
                ' The identity check keeps a newer set that replaced this one under the same name
                ' registered.
                If DataItemSets.ContainsKey(Name) AndAlso DataItemSets(Name) Is Me Then
                    DataItemSets.Remove(Name)
                End If

            End If
        End If
        Me.disposed = True
    End Sub
#End Region

    ''' <summary>
    ''' Raised only by the property setters above, with this set as sender.
    ''' </summary>
    Public Event Time_Changed(sender As Object, e As TimeEventArgs)
    Public Event Samples_Changed(sender As Object, e As SamplesEventArgs)
    Public Event SampleRate_Changed(sender As Object, e As TimeEventArgs)
    Public Event PlotType_Changed(sender As Object, e As PlotTypeEventArgs)
    Public Event StartCondition_Changed(sender As Object, e As TextEventArgs)
    Public Event StopCondition_Changed(sender As Object, e As TextEventArgs)
    Public Event Rollover_Changed(sender As Object, e As BooleanEventArgs)
End Class
