' Runs the lookup button on the WEBAPI测试窗口 form. It reads three search boxes and two combo boxes,
' then picks a target table, a field list, captions and type letters for the chosen query kind,
' and builds a LIKE filter from the search text. The selected account name is looked up in the
' K3CloudZT table. That row feeds WEBAPI_read, and its result string goes to WEBAPI_analyze, which
' fills WEBAPI测试窗口_Table1. Label1 shows progress before the read, after it, and after parsing,
' with elapsed seconds. Option Compare Text makes every string comparison here case-insensitive,
' including the Select Case on the query kind.
Option Compare Text
Imports Foxtable
Imports System.Windows.Forms

Partial Public Module UserCode
    Public Sub AuTbve73sfJHJUxbK(ByVal e As Foxtable.ControlEventArgs)
        '参数e中包含以下常用属性:
        'e.Form - 事件发生时所在的窗体

        '功能说明:查询按钮
        '请将要执行的相关代码写在下面
        Dim beginTime As Date = Now
        ' filter and ZD_content start as Nothing. A Nothing string compares equal to "" and
        ' concatenates as empty, and the filter = "" checks and the filter & ZD_content joins
        ' below rely on that.
        Dim filter As String
        Dim ZD_format As String
        Dim ZD_content As String
        ' form_LX chooses the Select Case branch; a value that matches no branch ends the sub
        ' before anything is read.
        Dim form_LX As String = Forms("WEBAPI测试窗口").Controls("ComboBox1").value
        Forms("WEBAPI测试窗口").Controls("Label1").text = "WEBAPI测试展示 正在读取【" & form_LX & "】记录,请稍等..."
        ' DoEvents lets the label repaint before the blocking web read starts.
        Application.DoEvents()

        Dim K3CloudZT As String = Forms("WEBAPI测试窗口").Controls("ComboBox2").value

        Dim tableid As String
        Dim srow As DataRow
        Dim types As String
        Dim parseTimeText As String
        Dim resultstr As String
        Dim time1 As Date
        Dim time2 As Date
        Dim readTimeText As String
        Dim captions As String

        Dim At1 As String = Forms("WEBAPI测试窗口").Controls("TextBox1").value
        Dim At2 As String = Forms("WEBAPI测试窗口").Controls("TextBox2").value
        Dim At3 As String = Forms("WEBAPI测试窗口").Controls("TextBox3").value
        ' Doubling single quotes keeps each search text inside its quoted LIKE literal, so O'Neil
        ' becomes O''Neil.
        At1 = Replace(At1, "'", "''")
        At2 = Replace(At2, "'", "''")
        At3 = Replace(At3, "'", "''")
        ' The general filter matches TextBox1 against FNumber and TextBox2 against FName, joined
        ' by and when both are set; branches that use other field names reset or replace it.
        If At1 <> "" Then
            filter = " FNumber like '%" & At1 & "%' "
        End If

        If At2 <> "" Then
            If filter = "" Then
                filter = " FName like '%" & At2 & "%' "
            Else
                filter = filter & " and FName like '%" & At2 & "%' "
            End If
        End If

        ' TextBox3 goes into ZD_content, not filter, so each branch decides whether to append it.
        ' Example: At1=A01 and At3=总部 give filter " FNumber like '%A01%' " and ZD_content " and
        ' FUseOrgId.FName like '%总部%' ", which 客户查询 joins into one condition.
        If At3 <> "" Then
            If filter = "" Then
                ZD_content = " FUseOrgId.FName like '%" & At3 & "%' "
            Else
                ZD_content = ZD_content & " and FUseOrgId.FName like '%" & At3 & "%' "
            End If
        End If

        ' Each case sets tableid, the field list ZD_format, the captions, and one type
        ' letter in types per caption, in the same order.
        Select Case form_LX
            Case "用户查询"

                tableid = "SEC_User"
                ZD_format = "FUserID ,FOrgOrgId ,FOrgOrgName , FName ,FMBACCONT,FDescription ,FUserAccount "
                captions = "用户ID,组织ID,组织名称,用户名称,云之家帐号,用户说明,用户账号"
                types = "I,I,C,C,C,C,C"
                ' 用户查询 clears the general filter, so TextBox1 is ignored here, and TextBox2 and
                ' TextBox3 are rebuilt against FName and FOrgOrgName.
                filter = ""
                If At2 <> "" Then
                    If filter = "" Then
                        filter = " FName like '%" & At2 & "%' "
                    Else
                        filter = filter & " and FName like '%" & At2 & "%' "
                    End If
                End If

                If At3 <> "" Then
                    If filter = "" Then
                        filter = " FOrgOrgName like '%" & At3 & "%' "
                    Else
                        filter = filter & " and FOrgOrgName like '%" & At3 & "%' "
                    End If
                End If


            Case "客户查询"

                tableid = "BD_Customer"
                ZD_format = "FUseOrgId.FName,FName,FNumber,FCUSTID ,FDocumentStatus "
                captions = "使用组织名称,客户名称,客户代码,内码,单据状态"
                ' FCUSTID is the fourth field, so its caption is the fourth caption 内码 and its
                ' letter is the fourth letter I.
                types = "C,C,C,I,C"

                filter = filter & ZD_content

            Case "供应商查询"

                tableid = "BD_Supplier"
                ZD_format = "FSupplierId,FName,Fnumber,FUseOrgId.FName"
                captions = "供应商内码,供应商名称,供应商代码,使用组织"
                types = "I,C,C,C"
                filter = filter & ZD_content

            Case "物料查询"
                tableid = "BD_MATERIAL"
                ZD_format = "FMATERIALID,FNumber,FName,Fspecification,FDescription, FErpClsID ,FBaseUnitId.FName,FUseOrgId.Fname,FBaseProperty,FDocumentStatus"
                captions = "物料内码,产品代码,产品名称,规格型号,产品描述,产品属性,产品单位,使用组织,分组,状态"
                types = "I,C,C,C,C,C,C,C,C,C"

                filter = filter & ZD_content

            Case "结算方式"
                tableid = "BD_SETTLETYPE"
                ZD_format = "FID,FNumber,FName,FDescription, FUseOrgId.Fname,FDocumentStatus"
                captions = "内码,结算方式代码,结算方式名称,描述,使用组织,数据状态"
                types = "I,C,C,C,C,C"
                filter = filter & ZD_content

            Case "收付款用途"
                tableid = "CN_RECPAYPURPOSE"
                ZD_format = "FID,FNumber,FName,FDescription, FRECPAYTYPE,FBUSINESSTYPE,FDocumentStatus"   'FRECPAYTYPE 收付款类型,FBUSINESSTYPE业务类型
                captions = "内码,结算方式代码,结算方式名称,描述,收付款类型,业务类型,数据状态"
                types = "I,C,C,C,C,C,C"
                filter = filter & ZD_content

            Case "银行账号"
                tableid = "CN_BANKACNT"
                ZD_format = "FNumber,FName,FBANKID.FName,FACNTBRANCHNUMBER ,FACCOUNTTYPE, FUseOrgId.Fname,FDocumentStatus"
                captions = "银行账号代码,银行账号名称,开户银行,联行号,账号类型,使用组织,数据状态"
                types = "C,C,C,C,C,C,C"
                filter = filter & ZD_content

            Case "仓库查询"
                tableid = "BD_STOCK" '仓库
                ZD_format = "FStockId,FGroup.FNumber,FNumber,Fname,FDescription,FAddress,FStockProperty, FStockStatusType, FUseOrgId.Fname,FDocumentStatus,FCreateOrgId.Fname"
                captions = "仓库ID,分组, 仓库代码,仓库名称,描述,仓库地址,仓库属性, 库存状态类型,使用组织,数据状态,创建组织"
                types = "I,C,C,C,C,C,C,C,C,C,C"
                filter = filter & ZD_content

            Case "人员查询"
                tableid = "BD_Empinfo"
                ZD_format = "FID,FNumber,Fname,FStaffNumber, FWorkOrgId.fname,FBaseProperty3,FDocumentStatus"
                captions = "人员ID,人员代码,姓名,员工号码,使用组织,所在部门,状态"
                types = "I,C,C,C,C,C,C"
                filter = filter & ZD_content

            ' Both names share one table and field set and produce identical queries.
            Case "单位查询", "部门查询"
                tableid = "BD_Department"
                ZD_format = "FDEPTID,FNumber,Fname,FUseOrgId.fname,FDocumentStatus"
                captions = "部门ID,部门代码,部门名称,使用组织,状态"
                types = "I,C,C,C,C"
                filter = filter & ZD_content

            Case "事业部"
                tableid = "BD_Department"
                ZD_format = "FDEPTID,FNumber,Fname,FUseOrgId.fname,FDocumentStatus"
                captions = "部门ID,部门代码,部门名称,使用组织,状态"
                types = "I,C,C,C,C"
                filter = filter & ZD_content
                ' After any search text, fixed conditions are added for names containing 事业部 and
                ' codes without a period, prefixed with and when a condition already exists.
                If filter = "" Then
                    filter = " Fname like '%事业部%' and FNumber not like '%.%' "
                Else
                    filter = filter & " and Fname like '%事业部%' and FNumber not like '%.%' "
                End If

            Case "制单人查询"
                tableid = "BD_OPERATOR"
                ZD_format = "FBizOrgId.fname,Fdept,FNumber,Fname,FOperatorId,FEntity_FEntryId,FStaffId"
                captions = "使用组织,部门,制单人代码,制单人姓名,内码,子内码,员工ID"
                types = "C,C,C,C,I,I,I"
                ' This table keys the organisation on FBizOrgId, so ZD_content is rebuilt here and
                ' replaces the FUseOrgId text built above instead of adding to it. With TextBox3
                ' empty it stays Nothing and filter is unchanged.
                If At3 <> "" Then
                    If filter = "" Then
                        ZD_content = " FBizOrgId.fname like '%" & At3 & "%' "
                    Else
                        ZD_content = " and FBizOrgId.fname  like '%" & At3 & "%' "
                    End If
                End If
                filter = filter & ZD_content

            Case "组织机构"
                tableid = "ORG_Organizations"
                ZD_format = "FOrgID,FNumber,FName,FDocumentStatus"
                captions = "内码,编码,组织名称,状态"
                types = "I,C,C,C"
                ' Same replacement as the branch above, with TextBox3 matched against FName.
                If At3 <> "" Then
                    If filter = "" Then
                        ZD_content = " FName like '%" & At3 & "%' "
                    Else
                        ZD_content = " and FName like '%" & At3 & "%' "
                    End If
                End If
                filter = filter & ZD_content

            Case "产品线", "销售类型", "补偿类型", "销售退货原因", "采购退料原因"
                tableid = "BOS_ASSISTANTDATA_DETAIL" '基础资料
                ZD_format = "FNumber,FDataValue,FId.FName"
                captions = "编码,名称,类别名称"
                types = "C,C,C"
                ' All five names share one table. The search boxes are ignored and the selected
                ' name becomes the category filter, e.g. 销售类型 gives " FId.FName like '%销售类型%' ".
                filter = " FId.FName like '%" & form_LX & "%' "

            Case "销售合同号查询"
                tableid = "kd60d1eb9f45e4964b00c29d1a19049fa" '基础资料
                ZD_format = "FID,FCreateOrgId.fname,FUseOrgId.fname,FNumber,Fname,FAmount2,FBase1.FNAME,FLargeText,FCreatorId.FNAME,FCreateDate,FDocumentStatus"
                captions = "FID,创建组织,组织名称,合同编码,销售合同号,合同总额,客户具体名称,内容描述,创建人,创建日期,数据状态"
                types = "I,C,C,C,C,B,C,C,C,D,C"
                filter = filter & ZD_content

            Case "采购合同号查询"
                tableid = "k7dc42b6f43a442dc8790f65ed4319191" '基础资料
                ZD_format = "FID,FCreateOrgId.fname,FUseOrgId.fname,FNumber,Fname,FDescription,FCreatorId.FNAME,FCreateDate,FDocumentStatus"
                captions = "FID,创建组织,组织名称,合同编码,采购合同号,描述,创建人,创建日期,数据状态"
                types = "I,C,C,C,C,C,C,D,C"
                filter = filter & ZD_content

            Case "往来业务编码查询"
                tableid = "k531f5d1944b24475b01cd8b7bb6074b8" '基础资料
                ZD_format = "FID, FNumber, Fname, F_BHR_Assistant.FDataValue, F_BHR_Text, FDescription, F_BHR_Base ,FCreatorId.FNAME, FCreateDate,FDocumentStatus, FCreateOrgId.fname,FUseOrgId.fname"
                captions = "FID,证书编码,证书名称, 补偿类型,                    来源,    内容描述,     供应商名称, 创建人,            创建日期,  数据状态,      创建组织,    使用组织名称"
                types = "I,C,C,C,C,C,C,C,D,C,C,C"

                filter = filter & ZD_content

            Case "即时库存查询"

                tableid = "STK_Inventory"
                ZD_format = "FOwnerName,FStockId,FStockId.FNumber,FStockName,FMaterialId,FMaterialID.FNumber,FMaterialID.Fname,FMaterialID.Fspecification,  FMaterialID.FDescription   , FBaseQty,FStockOrgId.FNUMBER"
                ' The inventory query starts from a fixed owner and positive-quantity condition. A
                ' TextBox1 value replaces that whole filter with the material-number match, so the
                ' fixed conditions then drop out. TextBox2 and TextBox3 are appended to whichever
                ' filter is in place.
                filter = " FOwnerName like '%telretra%' and  FBaseQty>0 "
                captions = "组织名称,仓库内码,仓库代码,仓库名称,物料内码,产品长代码,产品名称,规格型号,产品描述,库存数量,组织编码"
                types = "C,I,C,C,I,C,C,C,C,I,C"
                If At1 <> "" Then
                    filter = " FMaterialID.FNumber Like '%" & At1 & "%' "
                End If

                If At2 <> "" Then
                    If filter = "" Then
                        filter = " FMaterialID.Fname like '%" & At2 & "%' "
                    Else
                        filter = filter & " and FMaterialID.Fname like '%" & At2 & "%' "
                    End If
                End If

                If At3 <> "" Then
                    If filter = "" Then
                        filter = " FOwnerName like '%" & At3 & "%' "
                    Else
                        filter = filter & " and FOwnerName like '%" & At3 & "%' "
                    End If
                End If


            Case Else
                ' Leaves before the account check and before the status bar reset at the end.
                Exit Sub
        End Select

        '以下为开始要执行的代码
        If K3CloudZT = "" Then
            ' An empty account choice only shows this message; no read happens.
            MessageBox.Show("请先选择金蝶云账号,谢谢!")
        Else
            ' The account name is quote-escaped for the Find expression. The matching row's
            ' K3CloudZTID, K3CloudUSERNAME and K3CloudMM columns go to WEBAPI_read together with
            ' the table, fields and filter.
            srow = DataTables("K3CloudZT").Find("ztmc='" & Replace(K3CloudZT, "'", "''") & "'")
            If srow IsNot Nothing Then
                resultstr = Functions.Execute("WEBAPI_read", srow("K3CloudZTID"), srow("K3CloudUSERNAME"), srow("K3CloudMM"), tableid, ZD_format, filter)
                time1 = Date.Now
                ' time2 keeps the moment the read finished, so parse time is measured from it
                ' while the total runs from beginTime. If the read ends 2 s after the start and
                ' parsing ends at 2.5 s, the label shows 2, 0.5 and 2.5 seconds.
                time2 = time1
                readTimeText = "WEBAPI测试展示 WEBAPI读取记录 耗时:" & (time1 - beginTime).TotalSeconds & "秒"
                Forms("WEBAPI测试窗口").Controls("Label1").text = readTimeText
                Application.DoEvents()
                ' The captions and type letters built above go with the raw result into
                ' WEBAPI_analyze, which targets the grid table by name.
                Functions.Execute("WEBAPI_analyze", "WEBAPI测试窗口_Table1", captions, types, resultstr)
                time1 = Date.Now
                parseTimeText = ",解析耗时:" & (time1 - time2).TotalSeconds & "秒"
                Forms("WEBAPI测试窗口").Controls("Label1").text = readTimeText & parseTimeText & ",总耗时:" & (time1 - beginTime).TotalSeconds & "秒"
            Else
                MessageBox.Show("帐套选择有误,请重选.如有疑问请和系统管理员联系!")
            End If
        End If

        ' Runs after either message and after a completed lookup.
        RibbonMenu.StatusBar.Reset()
    End Sub

End Module
