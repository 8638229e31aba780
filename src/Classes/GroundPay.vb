''' <summary>
''' Made by CreateCC's Load before any payment call; it holds no state of its own.
''' </summary>
Public Class GroundPay
End Class
