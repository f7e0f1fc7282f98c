Option Strict Off
Option Explicit On
Partial Public Class CtrlPageSpecialDetail
End Class
