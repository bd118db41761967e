Imports System.Runtime.InteropServices
Imports Rhino.PlugIns

' The plug-in's identity for Rhino, and the product web site (licences, updates, news) that
' obj_PlugIn reads as the remote server: the site stand-in on this machine.
<Assembly: Guid("97e91120-5f66-49c0-a636-d9d310692d27")>
<Assembly: PlugInDescription(DescriptionType.WebSite, "http://127.0.0.1:8765/")>
