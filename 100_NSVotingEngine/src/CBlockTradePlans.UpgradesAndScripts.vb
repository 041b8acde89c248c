' Moves a block's stored trade plan template from older saved layouts into the current one,
' compiles the script conditions of its long and short plans, evaluates the long and short
' position scripts, and reacts to script and delegate change notifications. Each UpdateTo method
' reads the `_Data` table through LoadTradePlanData, rebuilds a template from the binary blob or
' the XML, and writes it back with SaveTemplateData. CompileTemplate drives CompilePlan, which
' uses VBAKey, GetFunctionName and SaveScript to save every script before one compile. The
' notification handlers share moTemplate, moBaseTemplate and msStrategyPath, and they refresh
' mbTemplateValid after the conditions are re-ensured.
Imports System.IO
Imports CallaRo
Imports NorriVo
Imports PelviLix
Imports CALMEVIA
Imports GartaRa


Partial Public Class CBlockTradePlans
       Inherits CStrategyBlockBase

       'updates from a former version
#Region " Convert Versions "
       ''' <summary>
       ''' Converts the oldest binary layout handled here, which has no stored CopyLong flag, so the
       ''' flag is worked out by comparing the plans. When the `_Data` table is absent, only
       ''' sVersion changes.
       ''' </summary>
       Friend Sub UpdateTo2010PR3L(oConn As CADOConnection, sUniqueID As String, ByRef sVersion As String)
           Dim oTemplate As ITradePlanTemplate
           Dim sXMLTemplate As String,
               oLongPlan As ITradePlan,
               oMemoryStream As MemoryStream,
               oBinaryReader As BinaryReader,
               arrBinary() As Byte

           ' Every branch below ends by setting sVersion to the same final string, so the caller
           ' sees the block as fully current after any one of these converters.
           If oConn.TableExists(sUniqueID & "_Data") Then

               ' LoadTradePlanData fills both the XML text and the binary blob by reference, and
               ' the binary form wins whenever it holds at least one byte.
               LoadTradePlanData(sUniqueID, oConn, sXMLTemplate, arrBinary)

               ' A Nothing or zero-length blob falls through to the XML path, so a row with only
               ' XML still converts.
               If arrBinary IsNot Nothing AndAlso arrBinary.Length > 0 Then

                   oMemoryStream = New MemoryStream(arrBinary)
                   oBinaryReader = New BinaryReader(oMemoryStream)

                   oTemplate = moTradePlanMgr.EmptyTemplate()

                   ' The field order must match the old writer exactly: Int16 target, Int16
                   ' options class, length-prefixed name string, then the long plan and the short
                   ' plan.
                   oTemplate.Target = CType(oBinaryReader.ReadInt16, ITradePlanTemplate.enuTemplateTarget)
                   oTemplate.OptionsClass = CType(oBinaryReader.ReadInt16, ITradePlanTemplate.enuOptionsClass)
                   oTemplate.TemplateName = oBinaryReader.ReadString

                   ' Both plans are parsed from the same reader in sequence, so the short plan is
                   ' only read correctly if the long plan consumed exactly its own bytes.
                   oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oBinaryReader, "2010 PR3K")
                   oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oBinaryReader, "2010 PR3K")
                   ' The old layout did not carry the target on each plan, so it is copied down
                   ' from the template header onto both sides.
                   oTemplate.LongPlan.TemplateTarget = oTemplate.Target
                   oTemplate.ShortPlan.TemplateTarget = oTemplate.Target
                   ' Only the long plan is flagged here; the short plan keeps whatever LongSide
                   ' value TradePlanFromPriorBinary gave it.
                   oTemplate.LongPlan.LongSide = True

                   'Determine whether long and short sides were equal by creating a short side copy
                   'of the long side (Just set direction), then comparing short plan to short side copy
                   oLongPlan = moTradePlanMgr.CloneTradePlan(oTemplate.LongPlan)
                   oLongPlan.SetPlanDirection(IOrder.enuOrderAction.atSell)
                   oLongPlan.LongSide = False
                   ' CopyLong becomes True only when CompareTo returns exactly 0; any other result
                   ' keeps the two sides as independent plans.
                   oTemplate.CopyLong = (oLongPlan.CompareTo(oTemplate.ShortPlan, True) = 0)

                   ' The rebuilt template overwrites the block's stored data in the current
                   ' format.
                   SaveTemplateData(oConn, oTemplate, sUniqueID)

               Else
                   ' When there is no binary data, the XML is parsed instead; a Nothing result
                   ' means nothing usable was stored, so the plans are cleared instead of saved.
                   oTemplate = moTradePlanMgr.TradePlanTemplate(sXMLTemplate)
                   If oTemplate IsNot Nothing Then
                       SaveTemplateData(oConn, oTemplate, sUniqueID)
                   Else
                       ClearPlans(oConn, sUniqueID)
                   End If
               End If

           End If

           sVersion = "2018 PR2S2"
       End Sub

       ''' <summary>
       ''' From this layout on, a Boolean CopyLong follows the template name, so it is read directly
       ''' instead of being derived by comparison.
       ''' </summary>
       Friend Sub UpdateTo2011PR3L(oConn As CADOConnection, sUniqueID As String, ByRef sVersion As String)
           Dim oTemplate As ITradePlanTemplate
           Dim sXMLTemplate As String,
               oMemoryStream As MemoryStream,
               oBinaryReader As BinaryReader,
               arrBinary() As Byte

           If oConn.TableExists(sUniqueID & "_Data") Then

               LoadTradePlanData(sUniqueID, oConn, sXMLTemplate, arrBinary)

               If arrBinary IsNot Nothing AndAlso arrBinary.Length > 0 Then

                   oMemoryStream = New MemoryStream(arrBinary)
                   oBinaryReader = New BinaryReader(oMemoryStream)

                   oTemplate = moTradePlanMgr.EmptyTemplate()

                   oTemplate.Target = CType(oBinaryReader.ReadInt16(), ITradePlanTemplate.enuTemplateTarget)
                   oTemplate.OptionsClass = CType(oBinaryReader.ReadInt16(), ITradePlanTemplate.enuOptionsClass)
                   oTemplate.TemplateName = oBinaryReader.ReadString()
                   ' This read must stay between the name and the plans, or every later plan byte
                   ' is misaligned.
                   oTemplate.CopyLong = oBinaryReader.ReadBoolean()

                   ' The tag passed to TradePlanFromPriorBinary names the layout the blob was
                   ' written in, which is the version before the one this method converts to.
                   oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oBinaryReader, "2010 PR3L")
                   oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oBinaryReader, "2010 PR3L")

                   SaveTemplateData(oConn, oTemplate, sUniqueID)
               Else
                   oTemplate = moTradePlanMgr.TradePlanTemplate(sXMLTemplate)
                   If oTemplate IsNot Nothing Then
                       SaveTemplateData(oConn, oTemplate, sUniqueID)
                   Else
                       ClearPlans(oConn, sUniqueID)
                   End If
               End If

           End If

           sVersion = "2018 PR2S2"
       End Sub

       ''' <summary>
       ''' Same flow as the previous converter; only the prior-layout tag given to
       ''' TradePlanFromPriorBinary differs.
       ''' </summary>
       Friend Sub UpdateTo2011PR3X(oConn As CADOConnection, sUniqueID As String, ByRef sVersion As String)
           Dim oTemplate As ITradePlanTemplate
           Dim sXMLTemplate As String,
               oMemoryStream As MemoryStream,
               oBinaryReader As BinaryReader,
               arrBinary() As Byte

           If oConn.TableExists(sUniqueID & "_Data") Then

               LoadTradePlanData(sUniqueID, oConn, sXMLTemplate, arrBinary)

               If arrBinary IsNot Nothing AndAlso arrBinary.Length > 0 Then

                   oMemoryStream = New MemoryStream(arrBinary)
                   oBinaryReader = New BinaryReader(oMemoryStream)

                   oTemplate = moTradePlanMgr.EmptyTemplate()

                   oTemplate.Target = CType(oBinaryReader.ReadInt16(), ITradePlanTemplate.enuTemplateTarget)
                   oTemplate.OptionsClass = CType(oBinaryReader.ReadInt16(), ITradePlanTemplate.enuOptionsClass)
                   oTemplate.TemplateName = oBinaryReader.ReadString()
                   oTemplate.CopyLong = oBinaryReader.ReadBoolean()

                   oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oBinaryReader, "2011 PR3L")
                   oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oBinaryReader, "2011 PR3L")

                   SaveTemplateData(oConn, oTemplate, sUniqueID)
               Else
                   oTemplate = moTradePlanMgr.TradePlanTemplate(sXMLTemplate)
                   If oTemplate IsNot Nothing Then
                       SaveTemplateData(oConn, oTemplate, sUniqueID)
                   Else
                       ClearPlans(oConn, sUniqueID)
                   End If
               End If

           End If

           sVersion = "2018 PR2S2"
       End Sub

       ''' <summary>
       ''' Same header layout with CopyLong; the plans are parsed with the tag of the layout that
       ''' precedes this step.
       ''' </summary>
       Friend Sub UpdateTo2013PR2G(oConn As CADOConnection, sUniqueID As String, ByRef sVersion As String)
           Dim oTemplate As ITradePlanTemplate
           Dim sXMLTemplate As String,
               oMemoryStream As MemoryStream,
               oBinaryReader As BinaryReader,
               arrBinary() As Byte

           If oConn.TableExists(sUniqueID & "_Data") Then

               LoadTradePlanData(sUniqueID, oConn, sXMLTemplate, arrBinary)

               If arrBinary IsNot Nothing AndAlso arrBinary.Length > 0 Then

                   oMemoryStream = New MemoryStream(arrBinary)
                   oBinaryReader = New BinaryReader(oMemoryStream)

                   oTemplate = moTradePlanMgr.EmptyTemplate()

                   oTemplate.Target = CType(oBinaryReader.ReadInt16(), ITradePlanTemplate.enuTemplateTarget)
                   oTemplate.OptionsClass = CType(oBinaryReader.ReadInt16(), ITradePlanTemplate.enuOptionsClass)
                   oTemplate.TemplateName = oBinaryReader.ReadString()
                   oTemplate.CopyLong = oBinaryReader.ReadBoolean()

                   oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oBinaryReader, "2011 PR3X")
                   oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oBinaryReader, "2011 PR3X")

                   SaveTemplateData(oConn, oTemplate, sUniqueID)
               Else
                   oTemplate = moTradePlanMgr.TradePlanTemplate(sXMLTemplate)
                   If oTemplate IsNot Nothing Then
                       SaveTemplateData(oConn, oTemplate, sUniqueID)
                   Else
                       ClearPlans(oConn, sUniqueID)
                   End If
               End If

           End If

           sVersion = "2018 PR2S2"
       End Sub

       ''' <summary>
       ''' Identical steps to the other CopyLong-aware converters; the tag on the plan reads selects
       ''' the old plan layout.
       ''' </summary>
       Friend Sub UpdateTo2016PR3A(oConn As CADOConnection, sUniqueID As String, ByRef sVersion As String)
           Dim oTemplate As ITradePlanTemplate
           Dim sXMLTemplate As String,
               oMemoryStream As MemoryStream,
               oBinaryReader As BinaryReader,
               arrBinary() As Byte

           If oConn.TableExists(sUniqueID & "_Data") Then

               LoadTradePlanData(sUniqueID, oConn, sXMLTemplate, arrBinary)

               If arrBinary IsNot Nothing AndAlso arrBinary.Length > 0 Then

                   oMemoryStream = New MemoryStream(arrBinary)
                   oBinaryReader = New BinaryReader(oMemoryStream)

                   oTemplate = moTradePlanMgr.EmptyTemplate()

                   oTemplate.Target = CType(oBinaryReader.ReadInt16(), ITradePlanTemplate.enuTemplateTarget)
                   oTemplate.OptionsClass = CType(oBinaryReader.ReadInt16(), ITradePlanTemplate.enuOptionsClass)
                   oTemplate.TemplateName = oBinaryReader.ReadString()
                   oTemplate.CopyLong = oBinaryReader.ReadBoolean()

                   oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oBinaryReader, "2013 PR2G")
                   oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oBinaryReader, "2013 PR2G")

                   SaveTemplateData(oConn, oTemplate, sUniqueID)
               Else
                   oTemplate = moTradePlanMgr.TradePlanTemplate(sXMLTemplate)
                   If oTemplate IsNot Nothing Then
                       SaveTemplateData(oConn, oTemplate, sUniqueID)
                   Else
                       ClearPlans(oConn, sUniqueID)
                   End If
               End If

           End If

           sVersion = "2018 PR2S2"
       End Sub

       ''' <summary>
       ''' Same conversion as the neighbouring methods, with its own prior-layout tag for the plan
       ''' reads.
       ''' </summary>
       Friend Sub UpdateTo2016PR3D(oConn As CADOConnection, sUniqueID As String, ByRef sVersion As String)
           Dim oTemplate As ITradePlanTemplate
           Dim sXMLTemplate As String,
               oMemoryStream As MemoryStream,
               oBinaryReader As BinaryReader,
               arrBinary() As Byte

           If oConn.TableExists(sUniqueID & "_Data") Then

               LoadTradePlanData(sUniqueID, oConn, sXMLTemplate, arrBinary)

               If arrBinary IsNot Nothing AndAlso arrBinary.Length > 0 Then

                   oMemoryStream = New MemoryStream(arrBinary)
                   oBinaryReader = New BinaryReader(oMemoryStream)

                   oTemplate = moTradePlanMgr.EmptyTemplate()

                   oTemplate.Target = CType(oBinaryReader.ReadInt16(), ITradePlanTemplate.enuTemplateTarget)
                   oTemplate.OptionsClass = CType(oBinaryReader.ReadInt16(), ITradePlanTemplate.enuOptionsClass)
                   oTemplate.TemplateName = oBinaryReader.ReadString()
                   oTemplate.CopyLong = oBinaryReader.ReadBoolean()

                   oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oBinaryReader, "2016 PR3A")
                   oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oBinaryReader, "2016 PR3A")

                   SaveTemplateData(oConn, oTemplate, sUniqueID)
               Else
                   oTemplate = moTradePlanMgr.TradePlanTemplate(sXMLTemplate)
                   If oTemplate IsNot Nothing Then
                       SaveTemplateData(oConn, oTemplate, sUniqueID)
                   Else
                       ClearPlans(oConn, sUniqueID)
                   End If
               End If

           End If

           sVersion = "2018 PR2S2"
       End Sub

       ''' <summary>
       ''' Newest converter in this region; like the others, it rewrites the data and stamps the
       ''' shared final version string.
       ''' </summary>
       Friend Sub UpdateTo2018PR2D(oConn As CADOConnection, sUniqueID As String, ByRef sVersion As String)
           Dim oTemplate As ITradePlanTemplate
           Dim sXMLTemplate As String,
               oMemoryStream As MemoryStream,
               oBinaryReader As BinaryReader,
               arrBinary() As Byte

           If oConn.TableExists(sUniqueID & "_Data") Then

               LoadTradePlanData(sUniqueID, oConn, sXMLTemplate, arrBinary)

               If arrBinary IsNot Nothing AndAlso arrBinary.Length > 0 Then

                   oMemoryStream = New MemoryStream(arrBinary)
                   oBinaryReader = New BinaryReader(oMemoryStream)

                   oTemplate = moTradePlanMgr.EmptyTemplate()

                   oTemplate.Target = CType(oBinaryReader.ReadInt16(), ITradePlanTemplate.enuTemplateTarget)
                   oTemplate.OptionsClass = CType(oBinaryReader.ReadInt16(), ITradePlanTemplate.enuOptionsClass)
                   oTemplate.TemplateName = oBinaryReader.ReadString()
                   oTemplate.CopyLong = oBinaryReader.ReadBoolean()

                   oTemplate.LongPlan = moTradePlanMgr.TradePlanFromPriorBinary(oBinaryReader, "2016 PR3D")
                   oTemplate.ShortPlan = moTradePlanMgr.TradePlanFromPriorBinary(oBinaryReader, "2016 PR3D")

                   SaveTemplateData(oConn, oTemplate, sUniqueID)
               Else
                   oTemplate = moTradePlanMgr.TradePlanTemplate(sXMLTemplate)
                   If oTemplate IsNot Nothing Then
                       SaveTemplateData(oConn, oTemplate, sUniqueID)
                   Else
                       ClearPlans(oConn, sUniqueID)
                   End If
               End If

           End If

           sVersion = "2018 PR2S2"
       End Sub
#End Region


       ''' <summary>
       ''' Returns True only if both plans compile, and sErrorMsg describes the first plan that
       ''' failed. Because of the And-style nesting, the short plan is never compiled when the long
       ''' plan fails, and the function then returns its default False.
       ''' </summary>
       Friend Function CompileTemplate(sStrategyName As String, sBlockID As String,
                                       oTemplate As ITradePlanTemplate, ByRef sErrorMsg As String) As Boolean
           'This tests for basic compilation errors, not context errors in PrepareVBAStops()
           If CompilePlan(sStrategyName, sBlockID & "_LongPlan", oTemplate.LongPlan, sErrorMsg) Then
               ' The `_LongPlan` and `_ShortPlan` suffixes give each side its own VBA key, so the
               ' two plans' scripts are saved and compiled under separate keys.
               CompileTemplate = CompilePlan(sStrategyName, sBlockID & "_ShortPlan", oTemplate.ShortPlan, sErrorMsg)
           Else
               'Not CompileTemplate, message set
           End If

       End Function

       ''' <summary>
       ''' Saves the script of every entry or exit condition that is virtual-script typed, then
       ''' compiles them in one pass. Returns True when there is nothing to compile, including for a
       ''' Nothing plan or a plan with no steps.
       ''' </summary>
       Private Function CompilePlan(sStrategyName As String, sBlockID As String,
                                    oTradePlan As ITradePlan, ByRef sErrorMsg As String) As Boolean
           ' lstScripts collects the names returned by SaveScript, and is handed to
           ' DeleteProjectScripts along with the key before compiling.
           Dim lstScripts As New HashSet(Of String),
               sVBAKey As String,
               oStep As ITradeStep,
               oCondition As ITradeCondition,
               lIndexS As Integer,
               lIndexC As Integer,
               sFunctionName As String,
               sFailedFiles As String,
           fExecutableCreated As Boolean,
           aoFailedScripts() As CIDE.VBAErrorMsg

           ' Example: strategy "Alpha" and block "B1_LongPlan" give the key "_Alpha_B1_LongPlan".
           sVBAKey = VBAKey(sStrategyName, sBlockID)

           'We want to save all the scripts at once and compile them all at once
           If oTradePlan IsNot Nothing AndAlso oTradePlan.Steps.Count > 0 Then
               For lIndexS = 0 To oTradePlan.Steps.Count - 1
                   oStep = oTradePlan.Steps(lIndexS)
                   'Condition Script
                   For lIndexC = 0 To oStep.Conditions.Count - 1
                       oCondition = oStep.Conditions(lIndexC)
                       ' Only entry and exit conditions are considered; conditions of other types
                       ' never produce a script, even when they are virtual scripts.
                       If oCondition.ConditionType = ITradeCondition.enuConditionType.ConditionTypeEntry Or
                       oCondition.ConditionType = ITradeCondition.enuConditionType.ConditionTypeExits Then
                           If oCondition.VirtualType = ITradeCondition.enuVirtualType.VirtualScript Then
                               ' The function name is built from the step index and the condition
                               ' index, so each condition in a plan gets a distinct name under the
                               ' same key.
                               sFunctionName = GetFunctionName(sVBAKey, lIndexS, lIndexC)
                               lstScripts.Add(SaveScript(sVBAKey, sFunctionName, oCondition.VBARule))
                               ' Compilation is only attempted if at least one script was saved.
                               fExecutableCreated = True
                           End If
                       End If
                   Next lIndexC
               Next lIndexS
           End If

           'Now, compile the lot of them
           If fExecutableCreated Then
               ' This cleanup pass runs before the compile and is given the set of script names
               ' saved just above.
               CIDE.DeleteProjectScripts(enuVBACompileProject.eTradePlans, sVBAKey, lstScripts)
               CIDE.GetInstance().Compile(enuVBACompileProject.eTradePlans, sVBAKey, False, False, False, False, DateTime.MinValue, sFailedFiles)
               ' A Nothing or whitespace-only failure list means the compile succeeded.
               If sFailedFiles IsNot Nothing AndAlso sFailedFiles.Trim.Length > 0 Then
                   aoFailedScripts = CIDE.GetFailedFileVBAErrorMsg(sFailedFiles)
                   ' Failed scripts are deleted before the message is built, so a failed compile
                   ' does not leave those condition scripts saved under this key.
                   CIDE.DeleteFailedScripts(aoFailedScripts, enumVBAScriptType.eTradePlanCondition, sVBAKey)
                   'System was compiled, but there were compile failures
                   sErrorMsg = CIDE.ConvertErrorMsgIntoString(aoFailedScripts, False, True, "Trade Plans")
                   Return False
               End If
           End If

           Return True
       End Function

       ''' <summary>
       ''' Example: key "_Alpha_B1_LongPlan", step 2 and condition 0 give "_Alpha_B1_LongPlan_2_0"
       ''' before ScriptNameFix, and the result is then trimmed.
       ''' </summary>
       Private Function GetFunctionName(sVBAKey As String, nStep As Integer, nCondition As Integer) As String
           Return CIDE.ScriptNameFix(sVBAKey & "_" & nStep & "_" & nCondition).Trim
       End Function

       ''' <summary>
       ''' Joins a condition rule onto one line and makes it a single return expression before
       ''' saving it with the overwrite flag set.
       ''' </summary>
       Private Function SaveScript(sVBAKey As String, sFunction As String, sScript As String) As String
           ' Every CRLF becomes a space, so a rule entered over several lines is saved as a single
           ' expression.
           sScript = sScript.Replace(vbCrLf, " ").Trim
           ' InStr is 1-based with a text comparison, so a script that already starts with
           ' "Return" in any case is left unprefixed. Example: "Close > Open" becomes "Return
           ' Close > Open".
           If InStr(sScript, "Return", CompareMethod.Text) <> 1 Then
               sScript = "Return " & sScript
           End If

           'The function has a unique name here
           Return CIDE.SaveScript(enumVBAScriptType.eTradePlanCondition, sVBAKey, sFunction, sScript, True)
       End Function

       ''' <summary>
       ''' The leading underscore and separators must stay in step with the names that
       ''' GetFunctionName derives from this key.
       ''' </summary>
       Private Function VBAKey(sStrategyName As String, sBlockID As String) As String
           Return "_" & sStrategyName & "_" & sBlockID
       End Function

       ''' <summary>
       ''' Runs the long and short position scripts for the data provider and fills the two arrays
       ''' through GetFloatData. The Boolean flags report each side separately, and the result is
       ''' True when either side produced data.
       ''' </summary>
       Friend Function CalculateFulcrumPosition(sStrategyName As String, sUniqueID As String,
                                                oDP As CNSDPBase, ByRef afPositionLong() As Single,
                                                ByRef afPositionShort() As Single, ByRef bLongPosition As Boolean,
                                                ByRef bShortPosition As Boolean) As Boolean
           ' One indicator library instance is shared by both script evaluations.
           Dim oIndiLib As New CIndicatorLib,
               sPosition As String,
               oVBAFunc As CVBAFuncFloat

           'Long Plan
           sPosition = CIDE.ScriptNameFix(sStrategyName & "_" & sUniqueID & "_PositionLong")
           ' The script name is rebuilt from the strategy name, the unique ID and the
           ' `_PositionLong` suffix, then passed through ScriptNameFix, so it must match how those
           ' scripts were named when saved.
           oVBAFunc = New CVBAFuncFloat(sPosition)
           bLongPosition = oVBAFunc.GetFloatData(oDP, oIndiLib, afPositionLong)
           ' Each wrapper is disposed right after its single evaluation, before the next one is
           ' created.
           oVBAFunc.Dispose()
           'Short Plan
           sPosition = CIDE.ScriptNameFix(sStrategyName & "_" & sUniqueID & "_PositionShort")
           oVBAFunc = New CVBAFuncFloat(sPosition)
           ' The short side is evaluated even when the long side succeeded, because both flags and
           ' arrays are outputs.
           bShortPosition = oVBAFunc.GetFloatData(oDP, oIndiLib, afPositionShort)
           oVBAFunc.Dispose()
           ' Or, not OrElse: both flags are already set, so this only combines them.
           Return bLongPosition Or bShortPosition
       End Function

#Region "Notifications and Change Logic"
       ''' <summary>
       ''' The block identifies itself to script notifications by its own Name.
       ''' </summary>
       Public Overrides ReadOnly Property VBAScriptNotifyName As String
           Get
               Return Name
           End Get
       End Property

       ''' <summary>
       ''' Notifications for this block are handled at the reactive-signals priority level.
       ''' </summary>
       Public Overrides ReadOnly Property VBAScriptNotifyPriority As enumNotifyPriority
           Get
               Return enumNotifyPriority.eReactiveSignals
           End Get
       End Property

       Public Overrides Sub VBAScriptDeleted(nType As enumVBAScriptType, sProgID As String)
           ' Only deletions of trade plan scripts matter, and nothing is done while msStrategyPath
           ' is Nothing.
           If nType <> enumVBAScriptType.eTradePlan OrElse msStrategyPath Is Nothing Then Return
           'refresh the SDK objects depends on the changes made to the templates
           moTradePlanMgr.UpdateSDKCollections()
       End Sub

       ''' <summary>
       ''' Acts only if at least one changed script is a trade plan script; the arrays are scanned
       ''' but not modified despite being ByRef.
       ''' </summary>
       Public Overrides Sub VBAScriptChanged(ByRef anType() As enumVBAScriptType, ByRef asProgID() As String)
           If msStrategyPath Is Nothing Then Return
           Dim nIndex As Integer,
               fReasonable As Boolean

           ' A single matching entry is enough, so the scan stops at the first trade plan type.
           For nIndex = 0 To anType.Length - 1
               If CInt(anType.GetValue(nIndex)) = enumVBAScriptType.eTradePlan Then
                   fReasonable = True
                   Exit For
               End If
           Next nIndex
           If Not fReasonable Then Return

           'refresh the SDK objects depends on the changes made to the templates
           moTradePlanMgr.UpdateSDKCollections()
           ' With no loaded template, only the SDK collections are refreshed.
           If Not moTemplate Is Nothing Then
               ' Both the base template and the working template are re-ensured, because validity
               ' is read from the base while the stops are prepared on the working copy.
               moTradePlanMgr.EnsureConditions(moBaseTemplate)
               moTradePlanMgr.EnsureConditions(moTemplate)
               'Validate the conditions, etc
               PrepareVBAStops(moTemplate.LongPlan)
               PrepareVBAStops(moTemplate.ShortPlan)
               ' mbTemplateValid is recomputed only after the conditions and stops are refreshed,
               ' so it reflects the changed scripts.
               mbTemplateValid = moBaseTemplate.ValidateForStrategies
           End If

       End Sub

       ''' <summary>
       ''' Runs the same template refresh as VBAScriptChanged, but only for indicator user code,
       ''' reactive signals and voter projects, and without updating the SDK collections.
       ''' </summary>
       Public Overrides Sub DelegatesUpdated(nType As enuVBACompileProject)
           If msStrategyPath Is Nothing Then Return
           Select Case nType
               ' Any other compile project returns early and leaves the template and
               ' mbTemplateValid untouched.
               Case enuVBACompileProject.eIndicatorCSUserCode, enuVBACompileProject.eReactiveSignals, _
                    enuVBACompileProject.eVoters
                   'Continue
               Case Else
                   Return
           End Select

           If Not moTemplate Is Nothing Then
               moTradePlanMgr.EnsureConditions(moBaseTemplate)
               moTradePlanMgr.EnsureConditions(moTemplate)
               'Validate the conditions, etc
               PrepareVBAStops(moTemplate.LongPlan)
               PrepareVBAStops(moTemplate.ShortPlan)
               ' Validity again comes from the base template, after both templates were ensured
               ' and the long and short stops prepared.
               mbTemplateValid = moBaseTemplate.ValidateForStrategies
           End If
       End Sub

       ''' <summary>
       ''' True only when the working template targets options; this reads moTemplate directly, so
       ''' it expects a template to be loaded.
       ''' </summary>
       Public Overrides Function UsesOptions() As Boolean
           Return moTemplate.Target = ITradePlanTemplate.enuTemplateTarget.TemplateTargetOption
       End Function
#End Region

       ''' <summary>
       ''' Signal states for the long and short sides: each side has in-position, pending entry,
       ''' pending exit and re-entry states, with None meaning neither side.
       ''' </summary>
       Private Enum enuSignalState
           None
           InLong
           PendingLong
           PendingExitLong
           ReEntryLong
           InShort
           PendingShort
           PendingExitShort
           ReEntryShort
       End Enum

   End Class
