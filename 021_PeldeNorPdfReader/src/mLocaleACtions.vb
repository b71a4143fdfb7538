''' <summary>
''' Decides whether the operating system's installed UI language is one of a fixed set of
''' non-English languages by matching its LCID against hard-coded lists. A match in any listed Case
''' returns False. Every other LCID, including any never listed, is treated as English and returns
''' True.
''' </summary>
Public Module mLocaleActions
    Public Function IsEnglishOS() As Boolean
        On Error GoTo ErrorHandler

        ' Setting True first means that if reading the culture fails, the error handler runs and
        ' the function still reports English.
        IsEnglishOS = True


        ' InstalledUICulture is the language the OS was installed with, not the current user's or
        ' thread's culture; for example, an LCID of 1036 hits the French case and yields False.
        Dim LocaleID As Object = System.Globalization.CultureInfo.InstalledUICulture.LCID
        Select Case LocaleID
        Case 3076&, 5124&, 2052&, 4100&, 1028&  'Chinese
            IsEnglishOS = False
        Case 1030&      'Danish
            IsEnglishOS = False
        Case 1043&, 2067&   'Dutch
            IsEnglishOS = False
        Case 1035&      'Finnish
            IsEnglishOS = False
        Case 1036&, 2060&, 3084&, 5132&, 4108&   'French
            IsEnglishOS = False
        Case 1031&, 2055&, 3079&, 5127&, 4103&  'German
            IsEnglishOS = False
        Case 1032&      'Greek
            IsEnglishOS = False
        Case 1040&, 2064& 'Italian
            IsEnglishOS = False
        Case 1041&      'Japanese
            IsEnglishOS = False
        Case 1042&      'Korean
            IsEnglishOS = False
        Case 1086&, 2110& 'Malay
            IsEnglishOS = False
        Case 1046&, 2070& 'Portuguese
            IsEnglishOS = False
        Case 3082&, 1034&, 11274&, 16394&, 13322&, 9226&, 5130&, 7178&, 12298&, 4106&, 18442&, 2058&, 19466&, 6154&, 10250&, 20490&, 15370&, 17418&, 14346&, 8202& 'Spanish Modern Sort (3082)
            IsEnglishOS = False
        Case 1053&, 2077& 'Swedish
            IsEnglishOS = False
        Case 1055&      'Turkish
            IsEnglishOS = False
        Case 1025&, 5121&, 15361&, 3073&, 2049&, 11265&, 13313&, 12289&, 4097&, 6145&, 8193&, 16385&, 10241&, 7169&, 14337&, 9217& 'Arabic
            IsEnglishOS = False
        Case 1045&      'Polish
            IsEnglishOS = False
        Case Else   'English
            IsEnglishOS = True
        End Select

        Exit Function
ErrorHandler:
        Call subGlobalErrorHandler(Err.Description, Err.Number, Erl, "IsEnglishOS")
    End Function

End Module
