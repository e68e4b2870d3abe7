''' <summary>
''' These fields are shared add-in-wide and stay Nothing until assigned.
''' </summary>
Public Module Module1
    Public RETCOD As String
    Public XIDS As String
    Public XIVE As String
    Public XVXX As String
    Public XNSERIE As String
    Public XNSERIE0 As String
    Public XTIPO As String
    Public XVERSAO As String
    Public XEMAIL As String
    Public XCGC As String
    Public XCLIENTE As String
    Public XUF As String
    Public XUNAME As String
    Public XCNAME As String
    Public XSERIAL As String
    Public XCHAVE As String
    Public VVXX As String
    Public VNSERIE As String
    Public VNSERIE0 As String
    Public VTIPO As String
    Public VVERSAO As String
    Public VEMAIL As String
    Public VCGC As String
    Public VCLIENTE As String
    Public VUF As String
    Public VUNAME As String
    Public VCNAME As String
    Public VSERIAL As String
    Public VCHAVE As String
    Public LINHA As String
    Public JSURL As String
    Public JSON As String
    Public ARQINS As String
    Public ARQXXX As String
    Public ARQLOG As String
    Public ARQTXT As String
    Public ARQDAT As String
    Public ARQDTH As String
    Public ARQFTP As String
    Public ARQIPG As String
    Public ARQ000 As String
    Public XNTIPO As String
    Public VNTIPO As String
    Public XIDVE As String
    Public XIDI As String
    Public VTOTD As String
    ''' <summary>
    ''' Keeps only the characters whose Asc code lies from 48 to 57, the digits 0 through 9, in
    ''' their original order; for example "12.345-6/78" gives "12345678", and input with no digits
    ''' gives "".
    ''' </summary>
    Public Function SomenteNumeros(ByVal Numero As String) As String
        ' In Visual Basic, Nothing compares equal to "", so both Nothing and empty input return ""
        ' here.
        If Numero = "" Then
            Return ""
        End If
        Dim Tamanho As Integer
        Tamanho = Len(Numero)
        Dim Retorno As String
        Retorno = ""
        Dim Contador As Integer
        ' Mid counts from 1, so the loop runs from 1 through Len inclusive and visits every
        ' character once.
        For Contador = 1 To Tamanho
            If Asc(Mid(Numero, Contador, 1)) >= 48 And Asc(Mid(Numero, Contador, 1)) <= 57 Then
                ' Each kept digit is appended, so the result is never longer than the input.
                Retorno = Retorno & Mid(Numero, Contador, 1)
            End If
        Next
        Return Retorno
    End Function
End Module
