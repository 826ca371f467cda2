/*
 * Builds a WPF DataGrid's columns at run time from an attached collection of data-capture
 * headings, and rebuilds the Grid that holds the DataGrid around it. Setting BindableColumns
 * clears the columns. PopulateDatagridColumns then lays out the containing Grid, adding striped
 * background rows and a footer band behind the DataGrid. It then turns each heading's HeaderType
 * into a column built by one of the Create...Column methods, in collection order. Cells bind to
 * each row item, while headers bind either through a "proxy" resource or through a header template
 * that finds the ancestor DataGrid. The assigned collection is then watched, so a later Add
 * repeats the whole rebuild.
 */
using System;
using System.Collections;
using System.Collections.ObjectModel;
using System.Collections.Specialized;
using System.Globalization;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Data;
using System.Windows.Media;
using System.Windows.Shapes;
using Meltazo.Calibration.Jalvifen.Constants;
using Meltazo.Calibration.Jalvifen.Properties;
using Meltazo.Calibration.Jalvifen.Views.Controls;
using Meltazo.Calibration.Jalvifen.Views.Converters;
using Meltazo.Calibration.Jalvifen.Views.ValidationRules;

namespace Meltazo.Calibration.Jalvifen.Views.Behaviours
{
   /// <summary>
   /// Holds only the attached property and static helpers; the private constructor means it is used
   /// from XAML as DataGridColumnsBehavior.BindableColumns on a DataGrid.
   /// </summary>
   public sealed class DataGridColumnsBehavior
   {
      /// <summary>
      ///     Height of the dataGrid rows.
      /// </summary>
      private const int GridRowHeight = 29;

      /// <summary>
      ///     Height of the summary data in the footer row.
      /// </summary>
      private const int FooterRowHeight = 25;

      /// <summary>
      /// Registered with ObservableCollection&lt;IDataCaptureHeading&gt;, the type that
      /// GetBindableColumns and SetBindableColumns take.
      /// </summary>
      public static readonly DependencyProperty BindableColumnsProperty =
         DependencyProperty.RegisterAttached(
            "BindableColumns", typeof(ObservableCollection<IDataCaptureHeading>),
            typeof(DataGridColumnsBehavior),
            new UIPropertyMetadata(null, BindableColumnsPropertyChanged));

      private DataGridColumnsBehavior()
      {
      }

      /// <summary>
      ///     Called when [bindable columns property changed].
      /// </summary>
      private static void BindableColumnsPropertyChanged(
         DependencyObject source, DependencyPropertyChangedEventArgs e)
      {
         // The property must sit on a DataGrid whose direct parent is a Grid: both casts are used
         // unchecked, and that Grid is emptied and rebuilt around the data grid.
         var dataGrid = source as DataGrid;
         var containingGrid = dataGrid.Parent as Grid;

         var newColumns = e.NewValue as ObservableCollection<IDataCaptureHeading>;

         // Columns are cleared before the null check, so assigning null leaves an empty DataGrid
         // while the containing Grid keeps its previous layout.
         dataGrid.Columns.Clear();
         if (newColumns == null)
         {
            return;
         }

         PopulateDatagridColumns(containingGrid, dataGrid, newColumns);

         // The handler captures this DataGrid, its Grid and this collection, and a new one is
         // attached each time a collection is assigned.
         newColumns.CollectionChanged += (sender, e2) =>
         {
            NotifyCollectionChangedEventArgs args = e2;
            // Only Add rebuilds the columns, from the whole collection of headings; other actions
            // are ignored.
            if (args.Action == NotifyCollectionChangedAction.Add)
            {
               // Rebuilds from scratch rather than appending; adding a fourth heading to three
               // gives four fresh columns and four fresh stripe rows.
               dataGrid.Columns.Clear();
               PopulateDatagridColumns(containingGrid, dataGrid, newColumns);
            }
         };
      }

      /// <summary>
      ///     Gets the bindable columns.
      /// </summary>
      /// <param name="element">The element.</param>
      /// <returns></returns>
      /// <exception cref="System.ArgumentNullException">element</exception>
      public static ObservableCollection<IDataCaptureHeading> GetBindableColumns(
         DependencyObject element)
      {
         Guard.ArgumentNotNull(element);
         return (ObservableCollection<IDataCaptureHeading>)element.GetValue(BindableColumnsProperty);
      }

      /// <summary>
      ///     Sets the bindable columns.
      /// </summary>
      /// <param name="element">The element.</param>
      /// <param name="value">The value.</param>
      /// <exception cref="System.ArgumentNullException">element</exception>
      public static void SetBindableColumns(
         DependencyObject element, ObservableCollection<IDataCaptureHeading> value)
      {
         Guard.ArgumentNotNull(element);
         element.SetValue(BindableColumnsProperty, value);
      }

      /// <summary>
      ///     Populate the datagrid columns.
      /// </summary>
      /// <param name="containingGrid">The containing grid.</param>
      /// <param name="dataGrid">The datagrid.</param>
      /// <param name="columns">Columns to populate the grid with.</param>
      private static void PopulateDatagridColumns(
         Grid containingGrid, DataGrid dataGrid, IList columns)
      {
         SetupContainingGrid(containingGrid, dataGrid, columns);

         // Column order on screen follows the order of the headings in the collection.
         foreach (IDataCaptureHeading column in columns)
         {
            // Stays as an empty, unbound, headerless text column when HeaderType matches none of
            // the cases below.
            DataGridColumn generatedColumn = new DataGridTextColumn();
            switch (column.HeaderType)
            {
               case DataCaptureHeaderType.RunIndex:
                  generatedColumn = CreateRunIndexDataGridColumn();
                  break;
               case DataCaptureHeaderType.TargetIndex:
                  generatedColumn = CreateTargetIndexDataGridColumn();
                  break;
               case DataCaptureHeaderType.Direction:
                  generatedColumn = CreateDirectionDataGridColumn(column as DataCaptureHeadings);
                  break;
               case DataCaptureHeaderType.TargetValue:
                  generatedColumn = CreateTargetValueDataCaptureColumn(dataGrid);
                  break;
               case DataCaptureHeaderType.ErrorChannel:
                  generatedColumn = CreateErrorChannelDataGridColumn(
                     column as ErrorChannelDataCaptureHeading);
                  break;
            }

            dataGrid.Columns.Add(generatedColumn);
         }
      }

      private static void SetupContainingGrid(Grid containingGrid, DataGrid dataGrid, IList columns)
      {
         // Clearing Children also removes the DataGrid itself, which is why it is added back
         // straight away.
         containingGrid.Children.Clear();
         containingGrid.RowDefinitions.Clear();
         containingGrid.Children.Add(dataGrid);
         // The DataGrid starts in row 1 and spans one row per heading plus the footer row, leaving
         // row 0 above it.
         Grid.SetRowSpan(dataGrid, columns.Count + 1);
         Grid.SetRow(dataGrid, 1);

         // Row 0 is the only star-sized row, so it takes any spare height.
         containingGrid.RowDefinitions.Add(
            new RowDefinition { Height = new GridLength(1, GridUnitType.Star) });

         // Since the count starts at 1, this adds one fixed-height row per heading right after row
         // 0. With 3 headings the rows become 0 star, 1 to 3 at 29 px, then the Auto row added
         // next at index 4.
         while (containingGrid.RowDefinitions.Count < 1 + columns.Count)
         {
            containingGrid.RowDefinitions.Insert(
               1,
               new RowDefinition
               {
                  Height = new GridLength(GridRowHeight, GridUnitType.Pixel)
               });
         }

         containingGrid.RowDefinitions.Add(
            new RowDefinition { Height = new GridLength(1, GridUnitType.Auto) });

         // Stripes go in every row except row 0 and the last (footer) row; with 3 headings that is
         // rows 1, 2 and 3.
         for (var i = 1; i < containingGrid.RowDefinitions.Count - 1; i++)
         {
            var rectangle = CreateAlternatingRowColor(i);
            containingGrid.Children.Add(rectangle);
         }

         // The footer rectangle goes in the last row, here n + 1 for n headings.
         var rectangle1 = CreateFooterRow(containingGrid.RowDefinitions.Count - 1);
         containingGrid.Children.Add(rectangle1);
      }

      private static Rectangle CreateFooterRow(int rowNumber)
      {
         var col = new Rectangle
         {
            Height = FooterRowHeight,
            Stretch = Stretch.Fill,
            VerticalAlignment = VerticalAlignment.Top,
            Fill = Brushes.Transparent
         };

         Grid.SetRow(col, rowNumber);
         Grid.SetRowSpan(col, 1);

         return col;
      }

      private static Rectangle CreateAlternatingRowColor(int backgroundFill)
      {
         var col = new Rectangle
         {
            Height = GridRowHeight,
            Stretch = Stretch.Fill,
            VerticalAlignment = VerticalAlignment.Top
         };

         // Row parity picks the brush, so row 1 gets LightRowBrush, row 2 DarkRowBrush, and so on.
         if ((backgroundFill % 2) == 0)
         {
            // Application.FindResource throws if the key is missing, so both brushes must be
            // defined in application resources.
            col.Fill = Application.Current.FindResource("DarkRowBrush") as Brush;
         }
         else
         {
            col.Fill = Application.Current.FindResource("LightRowBrush") as Brush;
         }

         Grid.SetRow(col, backgroundFill);
         Grid.SetRowSpan(col, 1);

         return col;
      }

      private static DataGridColumn CreateTargetValueDataCaptureColumn(DataGrid dataGrid)
      {
         // DataGridColumn is not part of the visual tree and cannot inherit a DataContext, so
         // column-level bindings use the "proxy" resource as their Source. FindResource throws if
         // that resource is absent.
         var targetEditingEnabledBinding = new Binding("Data.LiveEditingTargetsEnabled")
         {
            Source = dataGrid.FindResource("proxy"),
            Converter = new BooleanInverterConverter()
         };
         // Two-way edits go through TextToLinearMeasurementConverter, TargetValidationRule and the
         // item's IDataErrorInfo errors.
         var newTargetValueBinding = new Binding("Target.Value")
         {
            Converter = new TextToLinearMeasurementConverter(),
            Mode = BindingMode.TwoWay,
            ConverterParameter = "Target",
            ValidatesOnDataErrors = true,
            NotifyOnValidationError = true,
            ValidationRules = { new TargetValidationRule() }
         };

         var headingBinding = new Binding
         {
            Path = new PropertyPath("Data.CapturePoints.TargetUnit.Symbol"),
            Source = dataGrid.FindResource("proxy"),
            Converter = new TargetHeaderConverter()
         };

         var column = new DataGridTextColumn
         {
            Binding = newTargetValueBinding
         };

         // IsReadOnly follows the proxy's LiveEditingTargetsEnabled, passed through
         // BooleanInverterConverter, so it changes while the column exists.
         System.Windows.Data.BindingOperations.SetBinding(
             column,
             DataGridColumn.IsReadOnlyProperty,
             targetEditingEnabledBinding);

         // Header text comes from the capture points' target unit symbol via TargetHeaderConverter
         // and updates when it changes.
         System.Windows.Data.BindingOperations.SetBinding(
             column,
             DataGridColumn.HeaderProperty,
             headingBinding);

         return column;
      }

      private static DataGridColumn CreateDirectionDataGridColumn(DataCaptureHeadings column)
      {
         var directionBinding = new Binding("Target.ApproachDirection");
         directionBinding.Converter = new RunDirectionToImageConverter();

         // Uses a ContentControl because the converter's result is shown as content rather than as
         // text.
         return new DataGridTemplateColumn
         {
            Header = column.HeaderText,
            CellTemplate = CreateContentControlDataTemplate(directionBinding)
         };
      }

      private static DataGridColumn CreateTargetIndexDataGridColumn()
      {
         // The empty Binding passes the row item and the second passes the ancestor DataGrid, so
         // TargetIndexConverter receives both.
         var indexBinding = new MultiBinding();
         indexBinding.Bindings.Add(new Binding());
         indexBinding.Bindings.Add(
            new Binding
            {
               RelativeSource = new RelativeSource(
                  RelativeSourceMode.FindAncestor, typeof(DataGrid), 1)
            });
         indexBinding.Converter = new TargetIndexConverter();

         // A RelativeSource works here because it sits inside a HeaderTemplate, whose TextBlock is
         // in the DataGrid's visual tree, unlike a binding set on the column itself.
         var headerBinding = new Binding
         {
            Path = new PropertyPath("DataContext.TotalNumberOfTargets"),
            RelativeSource = new RelativeSource(RelativeSourceMode.FindAncestor, typeof(DataGrid), 1),
            Converter = new TargetIndexHeaderConverter()
         };

         return new DataGridTemplateColumn
         {
            HeaderTemplate = CreateTextBlockHeaderDataTemplate(headerBinding),
            CellTemplate = CreateTextBlockDataTemplate(indexBinding)
         };
      }

      private static DataGridColumn CreateRunIndexDataGridColumn()
      {
         var indexBinding = new Binding("Target.RunIndex");
         indexBinding.Converter = new RunConverter();

         // Same header-template approach as the target index column, but showing the DataGrid
         // DataContext's TotalNumberOfRuns.
         var headerBinding = new Binding
         {
            Path = new PropertyPath("DataContext.TotalNumberOfRuns"),
            RelativeSource = new RelativeSource(RelativeSourceMode.FindAncestor, typeof(DataGrid), 1),
            Converter = new RunHeaderConverter()
         };

         return new DataGridTemplateColumn
         {
            HeaderTemplate = CreateTextBlockHeaderDataTemplate(headerBinding),
            CellTemplate = CreateTextBlockDataTemplate(indexBinding)
         };
      }

      private static DataGridColumn CreateErrorChannelDataGridColumn(
         ErrorChannelDataCaptureHeading column)
      {
         // Every error column binds to the same Errors value; the channel index passed as
         // ConverterParameter selects which channel this column shows.
         var errorBinding = new Binding("Errors");
         errorBinding.Converter = new ChannelErrorMultiConverter();
         errorBinding.ConverterParameter = column.ChannelIndex;

         return new DataGridTemplateColumn
         {
            Header = CreateErrorChannelHeaderName(column.ChannelName, column.UnitSymbol),
            CellTemplate = CreateTextBlockDataTemplate(errorBinding)
         };
      }

      /// <summary>
      /// Produces "name (unit)"; for example, channel "A" with unit "mm" gives "A (mm)".
      /// </summary>
      private static string CreateErrorChannelHeaderName(string channelName, string unit)
      {
         var channelColumnHeaderName = string.Empty;

         // The setting is read only when the column is built, so changing it takes effect on the
         // next rebuild.
         if (Settings.Default.DisplayIsoChannelNames)
         {
            channelColumnHeaderName = String.Format(CultureInfo.CurrentCulture,
               "{0} ({1})",
               ErrorNameConverter.ConvertToIso(channelName), unit);
         }
         else
         {
            channelColumnHeaderName = String.Format(CultureInfo.CurrentCulture,
               "{0} ({1})",
               channelName, unit);
         }

         return channelColumnHeaderName;
      }

      private static DataTemplate CreateTextBlockDataTemplate(Binding binding)
      {
         var dt = new DataTemplate();
         var factoryTxtBlk = new FrameworkElementFactory(typeof(TextBlock));
         factoryTxtBlk.SetBinding(TextBlock.TextProperty, binding);
         // Fixed at 29 to match GridRowHeight, keeping cells aligned with the stripe rectangles.
         factoryTxtBlk.SetValue(FrameworkElement.HeightProperty, 29.0);

         dt.VisualTree = factoryTxtBlk;
         return dt;
      }

      private static DataTemplate CreateTextBlockHeaderDataTemplate(Binding binding)
      {
         var dt = new DataTemplate();
         var factoryTxtBlk = new FrameworkElementFactory(typeof(TextBlock));
         factoryTxtBlk.SetBinding(TextBlock.TextProperty, binding);
         factoryTxtBlk.SetValue(FrameworkElement.HeightProperty, 29.0);
         factoryTxtBlk.SetValue(FrameworkElement.HorizontalAlignmentProperty, HorizontalAlignment.Left);
         // Header variant: left-aligned with a 5-unit top margin to shift the text down within the
         // same 29 height.
         factoryTxtBlk.SetValue(FrameworkElement.MarginProperty, new Thickness(0, 5, 0, 0));
         dt.VisualTree = factoryTxtBlk;
         return dt;
      }

      private static DataTemplate CreateTextBlockDataTemplate(MultiBinding binding)
      {
         var dt = new DataTemplate();
         var factoryTxtBlk = new FrameworkElementFactory(typeof(TextBlock));
         factoryTxtBlk.SetBinding(TextBlock.TextProperty, binding);
         factoryTxtBlk.SetValue(FrameworkElement.HeightProperty, 29.0);
         dt.VisualTree = factoryTxtBlk;
         return dt;
      }

      private static DataTemplate CreateContentControlDataTemplate(Binding binding)
      {
         var dt = new DataTemplate();
         var factoryCntntCntrl = new FrameworkElementFactory(typeof(ContentControl));
         factoryCntntCntrl.SetBinding(ContentControl.ContentProperty, binding);
         factoryCntntCntrl.SetValue(FrameworkElement.HeightProperty, 29.0);

         dt.VisualTree = factoryCntntCntrl;
         return dt;
      }
   }
}
