Imports System.Reflection

Namespace Autodesk.Aecc
''' <summary>
''' Module members are implicitly Shared, so these Const strings can be used without qualification
''' anywhere in the assembly, and their values are compiled in where they are used.
''' </summary>
Module AssemblyInformation
    Public Const BuildTag As String = "C3D-Civil3D-Civil3D-r2018%2Ffcs_842.0"
    Public Const Comments As String = ""
    Public Const CompanyName As String = "Example Software, Inc."
    Public Const ProductName As String = "AutoCAD Civil 3D"
    Public Const ProductVersion As String = "12.0.842.0"
    Public Const LegalTrademarks As String = ""
    Public Const CopyrightNotice As String = "©Example Software, Inc. 1998-2017. All rights reserved."
    ''' <summary>
    ''' This holds the same string as ProductVersion but is a separate constant, so each must be
    ''' edited on its own.
    ''' </summary>
    Public Const FileVersion As String = "12.0.842.0"

End Module
End Namespace
