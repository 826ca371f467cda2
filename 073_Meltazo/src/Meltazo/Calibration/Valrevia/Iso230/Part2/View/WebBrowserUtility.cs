/*
 * Adds an attached BindableSource property so a WebBrowser's page can be set through data binding.
 * Each change is turned into a Uri and assigned to the browser's Source.
 */
using System;
using System.Windows;
using System.Windows.Controls;

namespace Meltazo.Calibration.Valrevia.Iso230.Part2.View
{
    public static class WebBrowserUtility
    {
        public static readonly DependencyProperty BindableSourceProperty =
            DependencyProperty.RegisterAttached(
               "BindableSource",
               typeof(object),
               typeof(WebBrowserUtility),
               new UIPropertyMetadata(null, BindableSourcePropertyChanged));


        public static object GetBindableSource(DependencyObject obj)
        {
            return obj.GetValue(BindableSourceProperty);
        }

        public static void SetBindableSource(DependencyObject obj, object value)
        {
            obj.SetValue(BindableSourceProperty, value);
        }

        public static void BindableSourcePropertyChanged(DependencyObject o, DependencyPropertyChangedEventArgs e)
        {
            var browser = o as WebBrowser;

            // On anything other than a WebBrowser, the value is stored but has no effect.
            if (browser == null)
            {
                return;
            }

            Uri uri = null;

            if (e.NewValue is string)
            {
                var uriString = e.NewValue as string;
                // A blank or whitespace string clears the page. A string that does not parse as an
                // absolute URI makes the Uri constructor throw UriFormatException.
                uri = String.IsNullOrWhiteSpace(uriString) ? null : new Uri(uriString);
            }
            else if (e.NewValue is Uri)
            {
                uri = e.NewValue as Uri;
            }

            // Any other value, including null, leaves uri null and so clears Source.
            browser.Source = uri;
        }
    }
}
