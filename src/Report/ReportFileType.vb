Namespace Report
    ''' <summary>
    ''' Formats a report can be saved in.
    ''' </summary>
    Public Enum ReportFileType
        HTML
        TXT
        CSV
    End Enum
End Namespace
