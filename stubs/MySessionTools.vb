' Stand-in for the maker's MySessionTools library: the signed-in working year, kept in the session.
Imports System.Web

Namespace MySessionTools
    Public Class SessionManager
        ''' <summary>The working year that sign-in keeps in the session; 0 when none is.</summary>
        Public Shared Property Default_Year As Integer
            Get
                Return CInt(If(HttpContext.Current.Session("Default_Year"), 0))
            End Get
            Set(value As Integer)
                HttpContext.Current.Session("Default_Year") = value
            End Set
        End Property
    End Class
End Namespace
