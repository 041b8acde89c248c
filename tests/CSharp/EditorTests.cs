using System;
using System.Drawing;
using System.IO;
using Editor;
using Microsoft.VisualBasic.CompilerServices;
using Xunit;

// 083_Editor: the script editor. Its language is read, as 099 sets it up, from a language DLL:
// here this test assembly, whose module below carries the attributes as 085's functions do.
[StandardModule]
public static class EditorTestLanguage
{
    [COTLanguageFunctions, CProperty("ADX_R", "NSIndi.CADX", "Indicator", "14", "ADX rating", "H,L,C", CProperty.enuLongsShorts.Medium)]
    public static float[] AverageDirectionalMovementRating(int nPeriods) { return null; }

    [COTLanguageFunctions, CProperty("ADX_R", "NSIndi.CADX", "Indicator", "14", "ADX rating", "H,L,C", CProperty.enuLongsShorts.Medium)]
    public static float[] AverageDirectionalMovementRating(float[] afHigh, float[] afLow, float[] afClose, int nPeriods) { return null; }

    [COTLanguageFunctions, CProperty("ABS", "", "Math")]
    public static float Absolute(float f) { return f; }

    [COTLanguageFunctions]
    public static void Plot(string sName, float[] afData) { }
}

public class EditorTestSignal
{
    [COTLanguageFunctions, CProperty("LongSignal", "", "Signals", "", "", "", CProperty.enuLongsShorts.eSupportsLongAndShortStrategy, "", (Enums.ExcludedUserType)246)]
    public const int LongSignal = 1;
}

public class EditorTests
{
    private static void ReadTheTestLanguage()
    {
        // As 099's CIDE does: the app folder, the language DLLs named relative to it
        TextEditorControlBase.sAppPath = Path.GetDirectoryName(typeof(EditorTests).Assembly.Location);
        TextEditorControlBase.sOTLanguagePath = new[] { @"\CSharpTests.dll" };
        TextEditorControl.InitializeCollections();
    }

    [Fact]
    public void KeywordsAndTheirShortNamesAreReadFromTheLanguageDll()
    {
        ReadTheTestLanguage();
        Assert.Equal("AverageDirectionalMovementRating", TextEditorControl.GetOtherName("adx_r", true));
        Assert.Equal("ADX_R", TextEditorControl.GetOtherName("AverageDirectionalMovementRating", false));
        Assert.Equal("Plot", TextEditorControl.GetOtherName("Plot", true));     // the parser turns it into _Plot
        Assert.Equal("", TextEditorControl.GetOtherName("Plot", false));       // no short name
        Assert.Equal("", TextEditorControl.GetOtherName("MyVariable", true));

        // One entry a function (not an overload), members of a class named with the class
        var colList = TextEditorControl.GetAttributeList();
        Assert.Equal(new object[] { "Absolute", "AverageDirectionalMovementRating", "EditorTestSignal.LongSignal" }, colList.Keys);
        var oAdx = (TextEditorControl.KeywordProperty)colList["AverageDirectionalMovementRating"];
        Assert.Equal(new[] { "ADX_R", "NSIndi.CADX", "Indicator", "14", "H,L,C" }, new[] { oAdx.sQualifiedShortName, oAdx.sClassName, oAdx.sCategory, oAdx.sParams, oAdx.sData });
        Assert.Equal(CProperty.enuLongsShorts.Medium, oAdx.enuLongOrShort);
        Assert.Equal(CProperty.enuLongsShorts.sBoth, ((TextEditorControl.KeywordProperty)colList["Absolute"]).enuLongOrShort);
        var oSignal = (TextEditorControl.KeywordProperty)colList["EditorTestSignal.LongSignal"];
        Assert.Equal("EditorTestSignal.LongSignal", oSignal.sQualifiedShortName);
        Assert.Equal(System.Reflection.MemberTypes.Field, oSignal.enuMemberType);
        // 246 leaves the signals to the IDE (OmniLanguage) alone
        Assert.Equal(0, (int)(oSignal.enuExcludedUserTypes & (Enums.ExcludedUserType)Enums.UserType.OmniLanguage));
        Assert.NotEqual(0, (int)(oSignal.enuExcludedUserTypes & (Enums.ExcludedUserType)Enums.UserType.Beginner));
    }

    [Fact]
    public void SignaturesConstantsAndKeywordsAnswerTheParser()
    {
        ReadTheTestLanguage();
        CMethodSignature[] aoSignatures = null;
        Assert.True(TextEditorControl.GetSignatures("ADX_R", ref aoSignatures));
        Assert.Equal(new[] { 1, 4 }, new[] { aoSignatures[0].ParamTypes.Length, aoSignatures[1].ParamTypes.Length });
        Assert.Equal(typeof(float[]), aoSignatures[1].ParamTypes[0]);
        Assert.Equal(typeof(float[]), aoSignatures[1].ReturnType);
        Assert.False(TextEditorControl.GetSignatures("LongSignal", ref aoSignatures));   // a constant

        Type oType = null;
        Assert.True(TextEditorControl.IsValidConstant("LongSignal", ref oType));
        Assert.Equal(typeof(int), oType);
        Assert.True(TextEditorControl.IsValidConstant("Red", ref oType));
        Assert.Equal(typeof(Color), oType);
        Assert.True(TextEditorControl.IsValidConstant("vbCrLf", ref oType));
        Assert.False(TextEditorControl.IsValidConstant("Close", ref oType));

        Assert.True(TextEditorControl.IsValidDotNetKeyWord("endif"));
        Assert.False(TextEditorControl.IsValidDotNetKeyWord("ADX_R"));
        Assert.True(TextEditorControl.IsValidKeyWord("ADX_R"));
        Assert.True(TextEditorControl.IsValidKeyWord("Dim"));
        Assert.False(TextEditorControl.IsValidKeyWord("MyRank"));
    }

    [Fact]
    public void UndoAndRedoGoBackAndForthThroughTheEdits()
    {
        var oEditor = new TextEditorControl();
        oEditor.Text = "B = 2";
        oEditor.InsertText("A = 1\r\n");                         // at the caret, the start
        Assert.Equal("A = 1\r\nB = 2", oEditor.GetCurrentText());
        oEditor.Undo();
        Assert.Equal("B = 2", oEditor.Text);
        Assert.True(oEditor.Document.UndoStack.CanRedo);
        oEditor.Undo();
        Assert.Equal("", oEditor.Text);
        Assert.False(oEditor.Document.UndoStack.CanUndo);
        oEditor.Redo();
        oEditor.Redo();
        Assert.Equal("A = 1\r\nB = 2", oEditor.Text);
        oEditor.Undo();
        oEditor.InsertText("C");                                   // a new edit drops the redo
        Assert.False(oEditor.Document.UndoStack.CanRedo);
    }

    [Fact]
    public void CommentAndIndentChangeEachSelectedLine()
    {
        var oEditor = new TextEditorControl();
        oEditor.Text = "A = 1\r\nB = 2\r\nC = 3";
        oEditor.ActiveTextAreaControl.Caret.Line = 1;
        oEditor.AddCommentBlock();                                 // the caret's line
        Assert.Equal("A = 1\r\n'B = 2\r\nC = 3", oEditor.Text);
        oEditor.SelectAll();
        oEditor.IncreaseLineIndent();
        Assert.Equal("    A = 1\r\n    'B = 2\r\n    C = 3", oEditor.Text);
        oEditor.RemoveCommentBlock();                              // the block stays selected
        oEditor.DecreaseLineIndent();
        Assert.Equal("A = 1\r\nB = 2\r\nC = 3", oEditor.Text);
        Assert.Equal(3, oEditor.Document.TotalNumberOfLines);
    }

    [Fact]
    public void AFileLoadsAsTheEditorSavesItWithNothingToUndo()
    {
        string sFile = Path.GetTempFileName();
        File.WriteAllText(sFile, "Dim x\nReturn x\r\n");
        var oEditor = new TextEditorControl();
        oEditor.Text = "old";
        Assert.Equal("Dim x\r\nReturn x\r\n", oEditor.LoadFile(sFile, 0, true));
        Assert.False(oEditor.Document.UndoStack.CanUndo);
        oEditor.SaveFile(sFile);
        Assert.Equal("Dim x\r\nReturn x\r\n", File.ReadAllText(sFile));
        File.Delete(sFile);
    }
}
