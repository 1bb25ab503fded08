Option Strict On
Option Explicit On
Imports System.Windows.Forms

Partial Class AboutForm
    Inherits Form

End Class
