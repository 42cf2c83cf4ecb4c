Option Strict Off
Option Explicit On

'マスター検索画面（このプログラムでは接続のみ使用）
Public Class FrmMs_Get
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Npgsql connection held as this form's only member; nothing in this class opens or closes it.
    ''' </summary>
    Public mcnnMate As NpgsqlConnection

End Class
