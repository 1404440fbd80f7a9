using System.Windows.Markup;

// Lets XAML reach this namespace through the schema URI as well as through clr-namespace.
[assembly: XmlnsDefinition("http://schemas.dralarel.net/wpflocalization/2007/xaml", "Dralarel.Wpf.Localization")]
