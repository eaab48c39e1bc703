''' <summary>
''' Helpers that the application's pages share.
''' </summary>
Public Class Common

    ''' <summary>
    ''' The head markup for the classes that the pages' markup uses: links, their disabled state,
    ''' the title and the line under it.
    ''' </summary>
    Public Shared Function ReturnCSSStyling() As String
        Return "<style type=""text/css"">" & Environment.NewLine &
            "body { font-family: Arial, sans-serif; font-size: 13px; }" & Environment.NewLine &
            ".stLink2 { color: #1a5d96; font-weight: bold; text-decoration: none; }" & Environment.NewLine &
            ".stLink2_Disabled, .aspNetDisabled { color: #999999; font-weight: bold; text-decoration: none; cursor: default; }" & Environment.NewLine &
            ".title { font-size: 16px; font-weight: bold; }" & Environment.NewLine &
            ".line { border-bottom: 1px solid #b7d2e6; margin: 4px 0 12px 0; }" & Environment.NewLine &
            "</style>"
    End Function

    Public Shared Function GetCurrentDateTime() As DateTime
        Return DateTime.Now
    End Function

End Class
