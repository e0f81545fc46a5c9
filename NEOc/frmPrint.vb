' Declares the frmPrint class with strict, explicit typing and inference off.
Option Strict On
Option Explicit On
Option Infer Off

Public Class frmPrint
End Class
