Imports System.Data.SqlClient
Imports Newtonsoft.Json
Imports Newtonsoft.Json.Linq
Imports Newtonsoft.Json.Serialization
Imports System.Web.Script.Serialization
''' <summary>
''' Code-behind whose Load handler does nothing, so the page's output comes from its markup and
''' controls alone.
''' </summary>
Public Class photoList
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

End Class
