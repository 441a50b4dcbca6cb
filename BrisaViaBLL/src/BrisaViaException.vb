Imports Microsoft.VisualBasic
Imports System
Imports BrisaVia.DbHelpers
Imports System.Web
Imports System.Security.Cryptography
Imports System.Runtime.CompilerServices


''' <summary>
''' Exception that carries a numeric code and the bare message, while the base class's Message holds
''' both combined.
''' </summary>
Public Class BrisaViaException
    Inherits ApplicationException

#Region "Override inherited ApplicationException's methods and properties"
    Public Overloads ReadOnly Property ErrorCode() As Integer
        Get
            ' VB names are case-insensitive, so Error_Code is the private error_code field set by
            ' the constructor.
            Return Error_Code
        End Get
    End Property
    Public Overloads ReadOnly Property ErrorMessage() As String
        Get
            Return Error_Message
        End Get
    End Property
#End Region

#Region " Class Member Declarations "
    Private error_code As Integer
    Private error_message As String
#End Region

#Region " Class Methods "
    Public Sub New(ByVal error_code As Integer, ByVal error_message As String)
        ' MyBase.New has to be the constructor's first statement, so the combined text comes from
        ' a shared helper: code 12 with "Not found" gives "Code: 12, Message: Not found".
        MyBase.New(CreateMessage(error_code, error_message))
        ' The parameters share the fields' names, so Me. is what reaches the fields here.
        Me.error_code = error_code
        Me.error_message = error_message
    End Sub

    Private Shared Function CreateMessage(ByVal error_code As Integer, ByVal error_message As String) As String
        Return String.Format("Code: {0}, Message: {1}", error_code, error_message)
    End Function
#End Region

End Class
