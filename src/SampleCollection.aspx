<%@ Page Language="VB" MasterPageFile="~/LabResult/LabResultHome.master" AutoEventWireup="false" CodeBehind="SampleCollection.aspx.vb" Inherits="LabResult_SampleCollection" Title="" %>

<asp:Content ContentPlaceHolderID="MasterHead" runat="Server">    
      <script type="text/javascript">var WorkListRequired='<%=WorkListRequired %>';</script>    
      <script type="text/javascript">var BarCodePopup='<%=BarCodePopup %>';</script>    
      <script type="text/javascript">var AuthReq='<%=AuthReq %>';</script>    
   
<style type="text/css">
.maininfo span {
    float: left;
}
</style>
</asp:Content>

<asp:Content ID="Content2" ContentPlaceHolderID="DoctorContentPlaceHolder" runat="Server">
    <asp:UpdatePanel ID="UpdatePanel1" runat="server">
        <ContentTemplate>
            <input type="hidden" id="hidScrollHeight" runat="server" ClientIDMode="Static" />
            <input type="hidden" id="hidtrclicked" runat="server" value="N" ClientIDMode="Static" />
            <input type="hidden" id="hidCuripop" runat="server" />
            <asp:UpdateProgress ID="divLoadMessage" runat="server">
                <ProgressTemplate>
                    <div class="divNormalMessage">
                        Processing.. Please Wait...
                    </div>
                </ProgressTemplate>
            </asp:UpdateProgress>
            <div id="DivPtId" runat="server" class="bedshift_popup_txt2">
            </div>
            <div id="divLoadProcedure" class="LGShadow LGBorder" style="display: none;">
            </div>
            <div id="divBillRemark" class="LGShadow LGBorder" style="display: none;">
            </div>
            <div id="DivDate" runat="server" style="position: absolute; top: 67px; left: 12%; width: 39%;">
                <span id="" class="UserName" style="cursor: default; margin-left: 10px; font-size: 12px;
                    padding-right: 30px; font-weight: bold;">From</span>
                <input type="text" id="txtFdate" runat="server" name="txtFDate" style="width: 70px;
                    margin-left: 5px;" tabindex="1" class="datepick" autocomplete="off" />
                <span id="" class="UserName" style="cursor: default; margin-left: 10px; font-size: 12px;
                    padding-right: 30px; font-weight: bold;">To</span>
                <input type="text" id="txtTdate" runat="server" name="txtTDate" style="width: 70px;
                    margin-left: 5px;" tabindex="2" class="datepick" autocomplete="off" />
                <input type="button" id="btnshow" runat="server" class="NewButton" value="Show" />
                <input type="hidden" id="hidbmcslno" runat="server" value="''" />
                <input type="hidden" id="hidbillno" runat="server" value="''" />
                <input type="hidden" id="hdnSlno" runat="server" value="F" />
                <input type="hidden" id="hidaccepted" runat="server" />
            </div>
            <div id="DivContent" style="width: 100%;">
                <div id='DivDashBoardIP' class='LGShadow Heightclass'>
                    <div id="DivMainCont" runat="server">
                        <div>
                            <div>
                                <input type="text" class="serchclass" runat="server" id="txtserpattype" style="width: 45%;
                                    position: relative; margin-left: 2%;" placeholder="Patient Type"
                                    title="Patient Type" />
                                <input type="hidden" id="hidptype" runat="server" />
                                <asp:RadioButton AutoPostBack="false" Style="display: none;" ID="RadAll" GroupName="Type"
                                    runat="server" />
                                <asp:RadioButton AutoPostBack="false" Style="display: none;" ID="RadIp" GroupName="Type"
                                    runat="server" />
                                <asp:RadioButton AutoPostBack="false" Style="display: none;" ID="RadOP" GroupName="Type"
                                    runat="server" />
                                <asp:RadioButton ID="RadVVIPSum" GroupName="Type" Style="display: none;"
                                    runat="server" AutoPostBack="false" />
                                <asp:RadioButton ID="radVIPSum" GroupName="Type" Style="display: none;"
                                    runat="server" AutoPostBack="false" />
                                <asp:RadioButton ID="radHPSum" GroupName="Type" Style="display: none;"
                                    runat="server" AutoPostBack="false" />
                                <asp:RadioButton ID="radEmerg" GroupName="Type" Style="display: none;"
                                    runat="server" AutoPostBack="false" />
                                <asp:RadioButton AutoPostBack="false" Style="display: none;" ID="radIPMain" GroupName="ALL"
                                    runat="server" />
                                <asp:RadioButton AutoPostBack="false" Style="display: none;" ID="RadOPMain" GroupName="ALL"
                                    runat="server" />
                                <asp:RadioButton AutoPostBack="false" Style="display: none;" ID="RadMainAll" GroupName="ALL"
                                    runat="server" />
                            </div>
                            <div style="position: relative; float: left; margin-left: 23px;">
                                Type <span id="TypeAllButton" runat="server" style="height: 22px; line-height: 22px;
                                    margin-top: 2px;" title="All" class="IOButtonLeft ActiveButton  ALL">All</span>
                                <span id="TypeIPButton" runat="server" style="width: 40px; height: 22px; line-height: 22px;
                                    margin-top: 2px;" title="In Patient" class="DPButtonMiddle ALL">IP</span> <span style="height: 22px; line-height: 22px; margin-top: 2px;"
                                        id="TypeOPButton" runat="server" title="In Patient"
                                        class="OIButtonRight ALL">OP</span>
                                <span>
                                <div id="divNurseStationSel" runat="server" class="LGShadow  divNurseStationSel" style="left: 9px; display: none;">
                                </div>
                                <input type="hidden" id="hdnNSCode" runat="server" /></span><span id="divNStations" runat="server" class="UserName" style="cursor: pointer; margin-left: 10%; padding-right: 2px;
                                    color: #37A800; position: absolute; line-height: 0px; margin-top: 4px; z-index: 1;" title="Change Nursing Station">Nursing Station<div id="divNurstations" runat="server" class="LGShadow  divNurseStationSel"
                                        style="left: 9px;
                                        display: none;">
                                    </div>
                                    <input type="hidden" id="hidNurSations" runat="server" /></span>
                            <input type="text" id="txtBillID" runat="server" class="" pasteable="true"
                                style="width: 16%;" placeholder="Bill# [Alt+1]" accesskey="1" MaxLength="6"
                                onblur="GetBIllNumber(this);" />
                            <input type="text" id="txtID" runat="server" class="" pasteable="true" style="width: 16%;"
                                placeholder="Patient ID [Alt+2]" accesskey="2" MaxLength="10" onblur="GetPatientNumber(this);" />
                            <input type="text" id="txtPatName" runat="server" class="" pasteable="true" style="width: 20%;"
                                placeholder="Patient Name [Alt+3]" accesskey="3" MaxLength="75" />
                            <input type="text" id="txtSeriveNo" runat="server" class="" pasteable="true" style="width: 14%;"
                                placeholder="Service# [Alt+4]" accesskey="4" MaxLength="15" />
                            <input type="text" id="txtmobileno" runat="server" class="" pasteable="true" style="width: 12%;"
                                placeholder="Mobile No [Alt+5]" accesskey="5" MaxLength="15" />
                            <input type="text" id="txtExternalClinic" runat="server" class="" pasteable="true" style="width: 14%;display:none;"
                                placeholder="External Clinic/Hospital" accesskey="5" />
                            <input type="hidden" id="hdnExternalClinic" runat="server" />
                            <asp:Image ID="btnSearch" AccessKey="R" CssClass="NewButton" ImageUrl="~/img/search.png"
                                onclick="SearchData();" Style="top: 8px;" runat="server" ToolTip="Search [Alt+R]" />
                            <table class="maininfo" style="margin: 0; background-color: #fff; width: 100%;">
                            </table>
                            <asp:Repeater ID="RptBillDetails" runat="server">
                                <HeaderTemplate>
                                    <table style="width: 100%; text-align: center; margin-left: 3px;" class="TestGrid GridHeader">
                                        <tr style="margin-left: 3px; width: 100%; height: 25px;">
                                            <td style="background-color: #89b0e1; width: 20px;">
                                                <input type="checkbox" id="chkAll" runat="server" onclick="CheckAll(this);" />
                                            </td>
                                            <td style="background-color: #89b0e1; width: 25px;">
                                                S.No
                                            </td>
                                            <td style="background-color: #89b0e1; width: 70px;">
                                                Bill No
                                            </td>
                                            <td style="background-color: #89b0e1; width: 130px;">
                                                Bill Date
                                            </td>
                                            <td style="background-color: #89b0e1; width: 60px;">
                                                P.No
                                            </td>
                                            <td style="background-color: #89b0e1; width: 250px;">
                                                Patient Name
                                            </td>
                                            <td style="background-color: #89b0e1; width: 280px;">
                                                Nursing Station
                                            </td>
                                            <td style="background-color: #89b0e1;">
                                            </td>
                                        </tr>
                                    </table>
                                    <div style="width: 100%; height: 370px; overflow: auto; overflow-x: hidden;">
                                        <table style="width: 100%;" class="BillDetails">
                                </HeaderTemplate>
                                <ItemTemplate>
                                        <tr>
                                            <td>
                                                <input type="checkbox" id="chkItems" runat="server" onclick="GetCheckedItems(this);" />
                                            </td>
                                            <td>
                                                <%#Container.ItemIndex + 1%>
                                                <input runat="server" id="hidSlno" type="hidden" value='<%#Container.ItemIndex + 1%>' />
                                            </td>
                                            <td>
                                                <%#If(Container.DataItem("OPIP") = "I", "<div class='IPstyle Legend'>IP</div>", "<div class='OP Legend'>OP</div>")%>
                                            </td>
                                            <td class="EnableSelection">
                                                <%#Container.DataItem("BillNo")%>
                                                <input runat="server" id="hidBillNo" type="hidden" value='<%#Container.DataItem("BillNo")%>' />
                                                <input runat="server" id="hidBillSlno" type="hidden" value='<%#Container.DataItem("BillSlno")%>' />
                                            </td>
                                            <td>
                                                <%#CDate(Container.DataItem("BillDate")).ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)%>
                                                <input runat="server" id="hidBillDate" type="hidden" value='<%#Container.DataItem("BillDate")%>' />
                                            </td>
                                            <td style="display: none;">
                                                <%#Container.DataItem("BillType")%>
                                                <input runat="server" id="hidBillType" type="hidden" value='<%#Container.DataItem("BillType")%>' />
                                            </td>
                                            <td class="EnableSelection">
                                                <%#HttpUtility.HtmlEncode(Container.DataItem("PtNo"))%>
                                                <input runat="server" id="hidPatientNo" type="hidden" value='<%#Container.DataItem("PtNo")%>' />
                                            </td>
                                            <td class="EnableSelection" title='<%#HttpUtility.HtmlEncode(Container.DataItem("PtName"))%>' style="max-width: 85px;
                                                text-overflow: ellipsis; overflow: hidden; white-space: nowrap;">
                                                <%#HttpUtility.HtmlEncode(Container.DataItem("PtName"))%>
                                            </td>
                                            <td>
                                                <%#If(Container.DataItem("PTC_PTTYPE") = "VV", "<img src='../Img/vvip.png'  alt='VVIP' title='VVIP' />", If(Container.DataItem("PTC_PTTYPE") = "VI", "<img src='../Img/vip.png'  alt='VIP' title='VIP' />", ""))%>
                                                <%#If(Container.DataItem("BMC_ER") = "Y", "<img id='imgEmergency' src='../img/emergency.png' style='float: right;height:15px;width:15px;' alt='Emergency img' title='Mark as Emergency' width='12px'>", "")%>
                                                <div class="InfectionFlag" data-infdisptno='<%#HttpUtility.HtmlEncode(Container.DataItem("PtNo"))%>'>
                                                    <%#If(Container.DataItem("VL_DISEASES") > 0, "<img id='imgalert' class='Vulnerable' src='../img/Diseases.png' alt='alert img' style='height:12px;width:12px;'>", "")%>
                                                    <%#If(Container.DataItem("CN_DISEASES") > 0, "<img id='imgalert' class='Contagious Vulnerable' src='../img/Diseases.png' alt='alert img' style='height:12px;width:12px;'>", "")%>
                                                </div>
                                                <%#If(IsDBNull(Container.DataItem("TSC_URGENT")), "", If(Container.DataItem("TSC_URGENT") = "H", "<div class='Legend LGShadow Priority HPSUM' style='float:right;padding: 1px;' title='High Priority Requests' <b>HP</b></div>", ""))%>
                                            </td>
                                            <td title='<%#Container.DataItem("NURSTATIONS")%>'>
                                                <%#If(IsDBNull(Container.DataItem("NURSTATIONS")), "", Left(StrConv(Container.DataItem("NURSTATIONS").ToString(), VbStrConv.ProperCase, 0).ToString(), 10).Trim() + "...")%>
                                            </td>
                                            <td>
                                                <div id="divAllergyIndications" runat="server" class="AllergyFlag">
                                                    <div id="divAllergy" runat="server" title="Allergy" data-allergyptno='<%#Container.DataItem("PtNo")%>'>
                                                    </div>
                                                </div>
                                            </td>
                                            <td>
                                                <div id="divLoadProcedures" runat="server" class="ProcedureFlag" data-billno='<%#Container.DataItem("BillNo")%>'
                                                    data-billslno='<%#Container.DataItem("BillSlno")%>'
                                                    data-ptno='<%#Container.DataItem("PtNo")%>'>
                                                </div>
                                            </td>
                                        </tr>
                                </ItemTemplate>
                                <FooterTemplate>
                                        </table>
                                </FooterTemplate>
                            </asp:Repeater>
                            <asp:PlaceHolder ID="plhtests" runat="server"></asp:PlaceHolder>
                            </div>
                            <div id="divSample" style="display: none; width: 100%;background-color:#fff;">
                                <asp:Repeater ID="RptSample" runat="server">
                                    <HeaderTemplate>
                                        <table style="width: 100%; text-align: center; margin-left: 3px;" class="SampleGrid">
                                            <tr style="margin-left: 3px; width: 100%; height: 25px;">
                                                <td style="background-color: #89b0e1; width: 20px;">
                                                    <input type="checkbox" id="chkAll" onclick="CheckAll(this);">
                                                </td>
                                                <td style="background-color: #89b0e1; width: 25px;">
                                                    S.No
                                                </td>
                                                <td style="background-color: #89b0e1; width: 200px;">
                                                    Samples
                                                </td>
                                                <td style="background-color: #89b0e1; width: 135px;">
                                                    Sample No
                                                </td>
                                                <td style="background-color: #89b0e1;">
                                                    Reason For Rejection
                                                </td>
                                            </tr>
                                        </table>
                                        <div style="width: 100%; height: 90px; overflow: auto; overflow-x: hidden;">
                                            <table style="width: 100%;">
                                    </HeaderTemplate>
                                    <ItemTemplate>
                                        <tr>
                                            <td>
                                                <%#Container.ItemIndex + 1%>
                                                <input runat="server" id="hidSlno" type="hidden" value='<%#Container.ItemIndex + 1%>' />
                                            </td>
                                            <td>
                                                <%#HttpUtility.HtmlEncode(Me.TrimData(Container.DataItem("SUB")))%>
                                                <input runat="server" type="hidden" id="hidSubName" value='<%#Container.DataItem("SUB")%>' />
                                            </td>
                                            <td>
                                                <input runat="server" type="text" style="border: none; width: 40%;" id="txtSampleNo"
                                                    readonly="readonly" value='<%#Container.DataItem("SMC_SLNO")%>' />
                                                <input runat="server" type="checkbox" class="chkAll" id="ChkGenSlno" checked="" />
                                                <!-- <%#CBool(If(Container.DataItem("SMC_MARKED") = "Y", 1, 0))%>-->
                                                <input runat="server" type="hidden" id="hidsmcmarked" value='<%#Container.DataItem("SMC_MARKED")%>' />
                                            </td>
                                            <td>
                                                <asp:TextBox ID="txtreason" Style="resize: none; width: 96%; height: 16px;" TextMode="MultiLine"
                                                    runat="server"></asp:TextBox>                                                    
                                                <input runat="server" type="hidden" id="hidSampleDate" value='<%# DataBinder.Eval(Container.DataItem, "SMC_DATE", "{0:d/M/yyyy hh:mm:ss tt}")%>' />
                                                <input runat="server" type="hidden" id="hidbmc_slno" value='<%#Container.DataItem("BMC_SLNO")%>' />
                                                <input runat="server" type="hidden" id="hidMainpdcode" value='<%#Container.DataItem("PD_CODE")%>' />
                                                <input runat="server" type="hidden" id="hidsubpdcode" value='<%#Container.DataItem("SMC_TSCPDCODE")%>' />
                                                <input runat="server" type="hidden" id="hidbmccount" value='<%#Container.DataItem("BMC_CNT")%>' />
                                                <input runat="server" type="hidden" id="hidSmcSlno" value='<%#Container.DataItem("SMC_SLNO")%>' />
                                            </td>
                                        </tr>
                                    </ItemTemplate>
                                    <FooterTemplate>
                                        </table>
                                    </FooterTemplate>
                                </asp:Repeater>
                            </div>
                            <asp:Button ID="BtnDelete" CssClass="NewButton" runat="server" Style="padding: 5px;
                                height: 37px; width: 100px; display: none;" TabIndex="5" Text=" Delete " />
                            <div id="divAccept" style="display: none; width: 100%;background-color:#fff;">
                                <asp:Repeater ID="RptAccept" runat="server">
                                    <HeaderTemplate>
                                        <table style="width: 100%; text-align: center; margin-left: 3px;" class="AcceptGrid">
                                            <tr style="margin-left: 3px; width: 100%; height: 25px;">
                                                <td style="background-color: #89b0e1; width: 20px;">
                                                    <input type="checkbox" id="chkMastSel" runat="server" ClientIDMode="Static" onclick="SelectAllSamples(this,'Accept');" checked="" />
                                                </td>
                                                <td style="background-color: #89b0e1; width: 25px;">
                                                    S.No
                                                </td>
                                                <td style="background-color: #89b0e1; width: 200px;">
                                                    Samples
                                                </td>
                                                <td style="background-color: #89b0e1; width: 135px;">
                                                    Sample No
                                                </td>
                                                <td style="background-color: #89b0e1;">
                                                    Work Group
                                                </td>
                                            </tr>
                                        </table>
                                        <div style="width: 100%; height: 90px; overflow: auto; overflow-x: hidden;">
                                            <table style="width: 100%;" class="AcceptTable">
                                    </HeaderTemplate>
                                    <ItemTemplate>
                                        <tr>
                                            <td>
                                                <%#Container.ItemIndex + 1%>
                                                <input runat="server" id="hidSlno" type="hidden" value='<%#Container.ItemIndex + 1%>' />
                                            </td>
                                            <td>
                                                <%#HttpUtility.HtmlEncode(Me.TrimData(Container.DataItem("SUB")))%>
                                                <input runat="server" type="hidden" id="hidSubName" value='<%#Container.DataItem("SUB")%>' />
                                            </td>
                                            <td>
                                                <input runat="server" type="checkbox" id="ChkAccept" class="chkAcc" checked="" />
                                            </td>
                                            <td>
                                                <input runat="server" type="text" style="border: none; width: 40%;" id="txtworkNo"
                                                    readonly="readonly" />
                                                <input runat="server" type="hidden" id="hidbmc_slno" value='<%#Container.DataItem("BMC_SLNO")%>' />
                                                <input runat="server" type="hidden" id="hidMainpdcode" value='<%#Container.DataItem("PD_CODE")%>' />
                                                <input runat="server" type="hidden" id="hidsubpdcode" value='<%#Container.DataItem("SMC_TSCPDCODE")%>' />
                                                <input runat="server" type="hidden" id="hidbmccount" value='<%#Container.DataItem("BMC_CNT")%>' />
                                                <input runat="server" type="hidden" id="hidSmcSlno" value='<%#Container.DataItem("SMC_SLNO")%>' />
                                            </td>
                                            <td>
                                                <select runat="server" id="selWorkGroup" style="width: 90%;">
                                                </select>
                                            </td>
                                        </tr>
                                    </ItemTemplate>
                                    <FooterTemplate>
                                        </table>
                                    </FooterTemplate>
                                </asp:Repeater>
                                <span class="UserName"><%=Session("UserName")%></span>
                                <table style="width: 100%;">
                                    <tbody id="tbdybarcode" runat="server">
                                    </tbody>
                                </table>
                                <input type="button" id="btnTempButton" runat="server" name="btnTempButton" class="NewButton eventgenerate"
                                    value=" Generate [Alt+G]" style="padding: 0px; height: 27px;
                                    width: 109px;" tabindex="5" onclick="GenerateSample(this);" accesskey="G" />
                                <asp:Button ID="btSave" CssClass="NewButton" runat="server" Text=" Generate "
                                    Style="padding: 5px;
                                    height: 37px; width: 100px; display: none;" TabIndex="4" />
                                <input type="button" id="btnPrint" runat="server" name="PrintButton" class="NewButton eventPreview"
                                    value=" Print [Alt+R] " style="padding: 0px; height: 27px; width: 109px; display: none;" tabindex="5" />
                                <input type="button" id="btnbarCode" runat="server" name="BarCodeButton" class="NewButton eventbarcode"
                                    value=" BarCode [Alt+B] " style="padding: 0px; height: 27px;
                                    width: 109px; display: none;" tabindex="5" accesskey="B" />
                                <input type="button" id="btnAccept" runat="server" name="AcceptButton" class="NewButton evetaccept"
                                    value=" Accept [Alt+A] " style="padding: 0px; height: 27px; width: 100px; display: none;" tabindex="5" accesskey="A" />
                                <input type="button" id="btndel" runat="server" class="NewButton eventdelete"
                                    style="padding: 0px;
                                    height: 27px; width: 109px; display: none;"
                                    value="Delete [Alt+L]" accesskey="L" />
                                <input type="hidden" id="hdndurations" runat="server" />
                                <input type="hidden" id="hdnmaxduration" runat="server" />
                                <input type="button" id="btnDummyNew" runat="server" class="NewButton" style="padding: 0px;
                                    height: 27px; width: 100px; display: none;"
                                    value="Delete" />
                            </div>
                            <div id="divExpTime" runat="server" ClientIDMode="Static" style="width: 23%; float: right; height: 32px;
                                background-color: rgba(255, 165, 0, 0.94); position: relative; margin-top: -34px;
                                margin-right: 27px; padding: 3px; text-align: left; display: none;">
                                <span id="Span1" runat="server" style="">
                                    <label>
                                        Expected Delivery Time</label><br />
                                    <label id="lblExpTime" runat="server" style="color: rgb(245, 245, 245); font-size: 20px;
                                        font-weight: bold;">
                                    </label>
                                </span>
                            </div>
                        </div>
                    </div>
                    <div id="divVvipReq" runat="server" class="SummaryCount vvipsub">
                        0
                    </div>
                    <div id="divVipreq" runat="server" class="SummaryCount vipSub">
                        0
                    </div>
                    <div id="divHpReq" runat="server" class="SummaryCount HPSub">
                        0
                    </div>
                    <div id="divIp" runat="server" class="SummaryCount IPSUB">
                        0
                    </div>
                    <div id="divOP" runat="server" class="SummaryCount OPSUB">
                        0
                    </div>
                    <div id="divEmerg" runat="server" class="SummaryCount emrgSUB">
                        0
                    </div>
                    <div id="divtotReq" runat="server" class="SummaryCount">
                        0
                    </div>
                    <span id="VVIPCount" runat="server" class="Datacount"
                        style="font-weight: bold; margin-top: -5px;
                        margin-left: -3px; padding-left: 5px;"></span>
                    <span id="VIPCount" runat="server" class="Datacount"
                        style="font-weight: bold; margin-top: -5px;
                        margin-left: -3px; padding-left: 5px;"></span>
                    <span id="HPCount" runat="server" class="Datacount"></span>
                    <span id="DivIPCount" runat="server" class="Datacount"></span>
                    <span id="DivOpCount" runat="server" class="Datacount"
                        style="margin-top: -19PX; margin-left: 9px;"></span>
                    <span id="DivEmrgCount" runat="server" style="margin-top: -6PX;
                        margin-left: -4px;" class="Datacount"></span>
                </div>
            </div>
            <input type="hidden" id="hidBillslno" runat="server" />
            <input type="submit" value="text" id="btdummy" runat="server" style="display: none;" />
            <input type="button" id="btndummy" runat="server" style="display: none;" />
            <input type="button" id="btnRefresh" runat="server" style="display: none;" />
            <iframe id="SamplePreviewFrame" style="width: 100%; display: none"></iframe>
            <iframe id="AddAlleryFrame" style="width: 100%; display: none"></iframe>
            <input type="hidden" id="hdnDiagnosticCenter" runat="server" />
        </ContentTemplate>
    </asp:UpdatePanel>
</asp:Content>
