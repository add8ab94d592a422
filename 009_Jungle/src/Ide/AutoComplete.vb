#Region " Namespace Imports "


Imports System.Drawing
Imports System.Windows.Forms

#End Region

Namespace Ide

End Namespace
