Option Strict On
Option Explicit On

Partial Public Class photoList
End Class
