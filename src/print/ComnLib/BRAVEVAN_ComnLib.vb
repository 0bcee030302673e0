' Holds shared helpers: conversion between Unicode text and GBK bytes carried one per character,
' bounded left and right substrings, today's date as text, and the current user's name. The two
' GBK functions are inverses. Code page 28591 (ISO-8859-1) maps each byte 0–255 to the character
' with the same code, so any byte array survives being stored in a String.
Imports System.Text

Namespace ComnLib
    ''' <summary>
    ''' 公共函数：GBK 转换、字符串截取、系统日期和当前用户。
    ''' </summary>
    Public Class BRAVEVAN_ComnLib

#Region " 成员变量 "
        ''' <summary>
        ''' 当前用户名：打印模板中的 "&lt;&lt;绘图员&gt;&gt;" 由它替换。
        ''' </summary>
        Public Shared m_CurrentUserName As String = Environment.UserName
#End Region

#Region " 字符串 "
        ''' <summary>
        ''' GBK 字节串（每个字符承载一个字节）还原为 Unicode 字符串
        ''' </summary>
        Public Shared Function String_GBKToUnicode(ByVal strSource As String) As String
            If strSource Is Nothing Then Return ""
            ' Each character becomes exactly one byte; characters above U+00FF cannot survive this
            ' step. For example, characters with codes 0xD6 and 0xD0 become bytes D6 D0, which GBK
            ' then reads as one double-byte character.
            Dim bytes() As Byte = Encoding.GetEncoding(28591).GetBytes(strSource)
            Return Encoding.GetEncoding("GBK").GetString(bytes)
        End Function

        ''' <summary>
        ''' Unicode 字符串转为 GBK 字节串（每个字符承载一个字节）
        ''' </summary>
        Public Shared Function String_UnicodeToGBK(ByVal strSource As String) As String
            If strSource Is Nothing Then Return ""
            ' GBK emits one or two bytes per character, so one Chinese character comes back as a
            ' two-character string.
            Dim bytes() As Byte = Encoding.GetEncoding("GBK").GetBytes(strSource)
            Return Encoding.GetEncoding(28591).GetString(bytes)
        End Function

        ''' <summary>
        ''' 取左边 iLength 个字符；长度小于等于 0 时返回空串，超过字符串长度时返回整个字符串
        ''' </summary>
        Public Shared Function String_Left(ByVal strSource As String, ByVal iLength As Integer) As String
            If strSource Is Nothing OrElse iLength <= 0 Then Return ""
            ' This check keeps Substring from throwing. ("abcdef", 3) gives "abc", while ("ab", 5)
            ' gives "ab".
            If iLength >= strSource.Length Then Return strSource
            Return strSource.Substring(0, iLength)
        End Function

        ''' <summary>
        ''' 取右边 iLength 个字符；长度小于等于 0 时返回空串，超过字符串长度时返回整个字符串
        ''' </summary>
        Public Shared Function String_Right(ByVal strSource As String, ByVal iLength As Integer) As String
            If strSource Is Nothing OrElse iLength <= 0 Then Return ""
            If iLength >= strSource.Length Then Return strSource
            ' The start index is Length − iLength, so ("abcdef", 2) starts at 4 and gives "ef".
            Return strSource.Substring(strSource.Length - iLength)
        End Function
#End Region

#Region " 系统 "
        ''' <summary>
        ''' 系统日期（年月日），如 2026-12-18
        ''' </summary>
        Public Shared Function Sys_GetSystemDate_YMD() As String
            ' MM is month and dd is day, padded to fixed width.
            Return DateTime.Now.ToString("yyyy-MM-dd")
        End Function
#End Region

    End Class
End Namespace
