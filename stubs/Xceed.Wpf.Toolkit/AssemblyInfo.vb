' Stand-in for the Extended WPF Toolkit's XAML namespace: maps the toolkit's schema URI to the
' Xceed.Wpf.Toolkit namespace, so the program's xmlns:xctk lines resolve to the types here.

<Assembly: System.Windows.Markup.XmlnsDefinition("http://schemas.xceed.com/wpf/xaml/toolkit", "Xceed.Wpf.Toolkit")>
<Assembly: System.Windows.Markup.XmlnsPrefix("http://schemas.xceed.com/wpf/xaml/toolkit", "xctk")>
