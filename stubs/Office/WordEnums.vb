' Stand-in for the enumerations of Word's object model (Microsoft.Office.Interop.Word), with
' Word's own numeric values. Only the enums and members that the add-in uses.
Namespace Microsoft.Office.Interop.Word

    Public Enum WdColor
        wdColorAutomatic = -16777216
        wdColorBlack = 0
        wdColorDarkRed = 128
        wdColorRed = 255
        wdColorOrange = 26367
        wdColorGold = 52479
        wdColorYellow = 65535
        wdColorGreen = 32768
        wdColorSeaGreen = 6723891
        wdColorLightGreen = 13434828
        wdColorLightYellow = 10092543
        wdColorTurquoise = 13421568
        wdColorAqua = 13421619
        wdColorPaleBlue = 16764057
        wdColorRose = 13408767
        wdColorViolet = 8388736
        wdColorBlue = 16711680
        wdColorWhite = 16777215
    End Enum

    Public Enum WdColorIndex
        wdAuto = 0
        wdNoHighlight = 0
        wdBlack = 1
        wdBlue = 2
        wdTurquoise = 3
        wdBrightGreen = 4
        wdPink = 5
        wdRed = 6
        wdYellow = 7
        wdWhite = 8
    End Enum

    Public Enum WdThemeColorIndex
        wdNotThemeColor = -1
        wdThemeColorText1 = 13
        wdThemeColorBackground1 = 12
    End Enum

    Public Enum WdBaselineAlignment
        wdBaselineAlignTop = 0
        wdBaselineAlignCenter = 1
        wdBaselineAlignBaseline = 2
        wdBaselineAlignFarEast50 = 3
        wdBaselineAlignAuto = 4
    End Enum

    Public Enum WdBorderType
        wdBorderTop = -1
        wdBorderLeft = -2
        wdBorderBottom = -3
        wdBorderRight = -4
    End Enum

    Public Enum WdCharacterWidth
        wdWidthHalfWidth = 6
        wdWidthFullWidth = 7
    End Enum

    Public Enum WdCollapseDirection
        wdCollapseEnd = 0
        wdCollapseStart = 1
    End Enum

    Public Enum WdFieldType
        wdFieldEmpty = -1
        wdFieldPage = 33
    End Enum

    Public Enum WdFindWrap
        wdFindStop = 0
        wdFindContinue = 1
        wdFindAsk = 2
    End Enum

    Public Enum WdGutterStyle
        wdGutterPosLeft = 0
        wdGutterPosTop = 1
        wdGutterPosRight = 2
    End Enum

    Public Enum WdInformation
        wdActiveEndPageNumber = 3
        wdFirstCharacterLineNumber = 10
        wdInCommentPane = 26
    End Enum

    Public Enum WdLayoutMode
        wdLayoutModeDefault = 0
        wdLayoutModeGrid = 1
        wdLayoutModeLineGrid = 2
        wdLayoutModeGenko = 3
    End Enum

    Public Enum WdLineSpacing
        wdLineSpaceSingle = 0
        wdLineSpace1pt5 = 1
        wdLineSpaceDouble = 2
        wdLineSpaceAtLeast = 3
        wdLineSpaceExactly = 4
        wdLineSpaceMultiple = 5
    End Enum

    Public Enum WdLineStyle
        wdLineStyleNone = 0
        wdLineStyleSingle = 1
    End Enum

    Public Enum WdMovementType
        wdMove = 0
        wdExtend = 1
    End Enum

    Public Enum WdNumberType
        wdNumberParagraph = 1
        wdNumberListNum = 2
        wdNumberAllNumbers = 3
    End Enum

    Public Enum WdOrientation
        wdOrientPortrait = 0
        wdOrientLandscape = 1
    End Enum

    Public Enum WdOutlineLevel
        wdOutlineLevel1 = 1
        wdOutlineLevelBodyText = 10
    End Enum

    Public Enum WdPaperTray
        wdPrinterDefaultBin = 0
    End Enum

    Public Enum WdParagraphAlignment
        wdAlignParagraphLeft = 0
        wdAlignParagraphCenter = 1
        wdAlignParagraphRight = 2
        wdAlignParagraphJustify = 3
    End Enum

    Public Enum WdRecoveryType
        wdPasteDefault = 0
        wdFormatPlainText = 22
    End Enum

    Public Enum WdReplace
        wdReplaceNone = 0
        wdReplaceOne = 1
        wdReplaceAll = 2
    End Enum

    Public Enum WdRevisionType
        wdNoRevision = 0
        wdRevisionInsert = 1
        wdRevisionDelete = 2
    End Enum

    Public Enum WdSaveFormat
        wdFormatDocument = 0
        wdFormatText = 2
        wdFormatUnicodeText = 7
        wdFormatHTML = 8
        wdFormatFilteredHTML = 10
        wdFormatXMLDocument = 12
        wdFormatDocumentDefault = 16
    End Enum

    Public Enum WdSectionStart
        wdSectionContinuous = 0
        wdSectionNewColumn = 1
        wdSectionNewPage = 2
    End Enum

    Public Enum WdSeekView
        wdSeekMainDocument = 0
        wdSeekPrimaryHeader = 1
        wdSeekPrimaryFooter = 4
        wdSeekCurrentPageHeader = 9
        wdSeekCurrentPageFooter = 10
    End Enum

    Public Enum WdSpecialPane
        wdPaneNone = 0
    End Enum

    Public Enum WdStoryType
        wdMainTextStory = 1
        wdCommentsStory = 4
        wdPrimaryHeaderStory = 7
        wdPrimaryFooterStory = 9
    End Enum

    Public Enum WdTextOrientation
        wdTextOrientationHorizontal = 0
        wdTextOrientationVerticalFarEast = 1
    End Enum

    Public Enum WdTextboxTightWrap
        wdTightNone = 0
    End Enum

    Public Enum WdUnderline
        wdUnderlineNone = 0
        wdUnderlineSingle = 1
    End Enum

    Public Enum WdUnits
        wdCharacter = 1
        wdWord = 2
        wdSentence = 3
        wdParagraph = 4
        wdLine = 5
        wdStory = 6
    End Enum

    Public Enum WdVerticalAlignment
        wdAlignVerticalTop = 0
        wdAlignVerticalCenter = 1
    End Enum

    Public Enum WdViewType
        wdNormalView = 1
        wdOutlineView = 2
        wdPrintView = 3
        wdWebView = 6
    End Enum

    Public Enum WdWindowState
        wdWindowStateNormal = 0
        wdWindowStateMaximize = 1
        wdWindowStateMinimize = 2
    End Enum

    Public Enum WdHeaderFooterIndex
        wdHeaderFooterPrimary = 1
        wdHeaderFooterFirstPage = 2
        wdHeaderFooterEvenPages = 3
    End Enum

    Public Enum WdArrangeStyle
        wdTiled = 0
        wdIcons = 1
    End Enum

    Public Enum WdBreakType
        wdLineBreak = 6
        wdPageBreak = 7
    End Enum

End Namespace
