<%@ Page Language="VB" AutoEventWireup="false" CodeBehind="CentralLinePatientList.aspx.vb" Inherits="NS_CentralLinePatientList" %>

<!DOCTYPE html PUBLIC "-//W3C//DTD XHTML 1.0 Transitional//EN" "http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd">


<html xmlns="http://www.w3.org/1999/xhtml">
<head runat="server">
    <meta http-equiv="Content-Type" content="text/html; charset=utf-8" />
    <title>List of Central Line Patients</title>
    <link href="../jqueryui/css/cupertino/jquery-ui-1.10.0.custom.css" rel="stylesheet" />
    <link href="../css/EMRStyle.css" rel="stylesheet" type="text/css" />
    <link href="../css/EMRPatientRecord.css" rel="stylesheet" type="text/css" />
    <link href="../css/NSStyle.css" rel="stylesheet" type="text/css" />
    <script src="../Scripts/jquery-1.9.1.js" type="text/javascript"></script>
    <script src="../Scripts/php-date-formatter.min.js" type="text/javascript"></script>
    <script src="../Scripts/jquery.datetimepicker.min.js" type="text/javascript"></script>
    <script src="../Scripts/CentralLinePatientList.js" type="text/javascript"></script>
    <link href="../CSS/jquery.datetimepicker.css" rel="stylesheet" type="text/css" />
    <script type="text/javascript">

        $(document).ready(function () {
            Setwindow();

            SetDateTimePicker();

            if ('<% =Request("Form")%>') {

            }
        });
    </script>
</head>
<body>
    <form id="form1" runat="server">
        <div id="divLoadStatus1" class="divLoadStatus" style="display: none; top: 40px">
            Refreshing....
        </div>
        <asp:ScriptManager ID="ScriptManager2" runat="server"></asp:ScriptManager>
        <asp:UpdateProgress ID="updateProgress1" runat="server">
            <ProgressTemplate>
                <div class="divLoadStatus" style="top: 40px">
                    Working...Please Wait...
                </div>
            </ProgressTemplate>
        </asp:UpdateProgress>
        <div class="container-fluid header_main">
            <div class="col-md-2 col-sm-2 col-xs-3">
                <div style="font-weight: bold;">
                    Insert Date:</div>
                <div style="font-weight: bold;">
                    Removal Date:</div>
                <asp:UpdatePanel ID="updCentralPatients" runat="server">
                    <ContentTemplate>
                        <div id="DivCentLine" style="width: 80%; overflow-y: auto; max-height: 375px;">
                                  <input id="hdnMode" type="hidden" runat="server" />
                            <asp:Repeater ID="RptrCentLineEntry" runat="server">
                                <HeaderTemplate>
                                    <div class="GridDetails">
                                        <div class="row">
                                            <div class="GridHeader">
                                                <div class="Div_Repeatercount" style="width:6%">
                                                   SlNo
                                                </div>
                                                <div class="DivInsertDate">
                                                    Insert Date
                                                </div>
                                                <div class="DivRemovalDate">
                                                    Removal Date
                                                </div>
                                                <div class="DivButton" style="width:3%">
                                                    
                                                </div>
                                            </div>
                                        </div>
                                    </div>
                                    <table><tbody>
                                </HeaderTemplate>
                                <ItemTemplate>
                                    <tr class="TableData">
                                        <td style="width:6%;padding-left: 5px;">
                                            <%# Container.ItemIndex + 1%>

                                            <input id="hdnItemId" type="hidden" runat="server" value='<%# Container.ItemIndex + 1 %>' />
                                             <input id="hdnInsertDate" type="hidden" runat="server" value='<%# CDate(Container.DataItem("InsertDate")).ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)%>' />
                                             <input id="hdnRemovalDate" type="hidden" runat="server" value='<%# Container.DataItem("RemovalDate")%>' />  
                                             <input id="hdnCancelled" type="hidden" runat="server" value='<%# Container.DataItem("Cancelled")%>' />
                                             <input id="hidItemSlno" type="hidden" runat="server" value='<%# Container.DataItem("ItemSlno") %>' />       
                                        </td>
                                        <td style="width: 12%;padding-left: 4px;">
                                              <%# CDate(Container.DataItem("InsertDate")).ToString("dd/MM/yyyy hh:mm:ss tt", System.Globalization.CultureInfo.InvariantCulture)%>
                                        </td>
                                        <td style="width: 12%;padding-left: 6px;">
                                            
                                             <%# Container.DataItem("RemovalDate")%>
                                        </td>
                                        <td width="3%" align="center">
                                            <asp:ImageButton ID="BtnEdit" Style="padding: 2px" ImageUrl="../Img/Edit.png" class="NewButton"
                                                CommandName="EditRow" ToolTip="Edit Item" runat="server" CommandArgument='<%# Container.DataItem("ItemSlno")%>' />
                                        </td>
                                    </tr>
                                </ItemTemplate>
                                <FooterTemplate>
                                    <tr class="FootData">
                                        <td style="width: 6%;"></td>
                                        <td style="width: 12%;">
                                            <input type="text" name="txtInsertDate" runat="server" id="txtInsertDate" style="width: 250px;"
                                                class="Mandatory clsPickDate" autocomplete="off" />
                                              <input type="hidden" id="hidFootItemCancel" value="I" runat="server" />
                                             <input type="hidden" id="hidFootItemId" runat="server" />
                                             <input id="hidFootItemSlno" type="hidden" runat="server" />
                                            <input id="hidFootInsertDate" type="hidden" runat="server" />
                                        </td>
                                        <td style="width: 12%;">
                                            <input type="text" class="clsPickDate" name="txtRemovalDate" runat="server" id="txtRemovalDate"
                                                style="width: 250px; margin-left: 4px;" autocomplete="off" />
                                            <input id="hidFootRemovalDate" type="hidden" runat="server" />
                                        </td>
                                        <td style="width: 3%; text-align: center;">
                                            <asp:ImageButton ID="imgAdd" Style="padding: 2px" ImageUrl="../Img/OK.png" class="NewButton"
                                                runat="server" CommandName="AddItem" ToolTip="Add Item" />
                                        </td>
                                    </tr>
                                    </tbody></table>
                                </FooterTemplate>
                            </asp:Repeater>
                        </div>
                    </ContentTemplate>
                    <Triggers>
                        <asp:AsyncPostBackTrigger ControlID="btnSave" EventName="Click" />
                        <asp:AsyncPostBackTrigger ControlID="btnDummy" EventName="ServerClick" />
                        <asp:AsyncPostBackTrigger ControlID="btnFill" EventName="ServerClick" />
                    </Triggers>
                </asp:UpdatePanel>

                <div id="divSave" style="position: fixed; bottom: -5px; left: 0px; width: 100%; padding: 10px;"
                    class="ToolDiv">

                    <asp:Button ID="btnSave" runat="server" class="NewButton" Text="Save" ToolTip="Save Details"
                        Style="height: 35px; width: 80px; margin-left: 5px;" UseSubmitBehavior="false" />
                    <asp:Button ID="btnClose" runat="server" class="NewButton" Text="Close" ToolTip="Close"
                        Style="height: 35px; width: 80px; margin-left: 5px;" UseSubmitBehavior="false" />

                    <button id="btnDummy" runat="server" class="NewButton" style="height: 35px; width: 80px; display: none; visibility: hidden"></button>
                    <button id="btnFill" runat="server" class="NewButton" style="height: 35px; width: 80px; display: none; visibility: hidden"></button>
                </div>

            </div>
        </div>

    </form>
</body>
</html>
