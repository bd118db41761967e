Imports System.Runtime.InteropServices
Imports Rhino.PlugIns

' The plug-in's identity for Rhino, and the product web site (licences, updates, news) that
' obj_PlugIn reads as the remote server: the site stand-in on this machine.
<Assembly: Guid("5b0e4f1a-8f43-4c1e-9a52-3f0c2d7b6a11")>
<Assembly: PlugInDescription(DescriptionType.WebSite, "http://127.0.0.1:8765/")>
