<%@ Page Language="VB" AutoEventWireup="true" CodeBehind="OPConsultation.aspx.vb" Inherits="EMR_OPConsultation" %>

<!DOCTYPE html PUBLIC "-//W3C//DTD XHTML 1.0 Transitional//EN" "http://www.w3.org/TR/xhtml1/DTD/xhtml1-transitional.dtd">

<html xmlns="http://www.w3.org/1999/xhtml">
<head>
    <title>Consultation</title>

    <meta name="viewport" content="width=device-width, initial-scale=1.0, maximum-scale=1.0, user-scalable=no" />
    <link href="../Css/bootstrap.min.css" rel="stylesheet" />
    <link href="../Css/Summary.css" rel="stylesheet" />

    <script src="../Script/jquery-1.10.2.min.js"></script>
    <script src="../Script/bootstrap.min.js"></script>
    <script src="../Script/moment.js" type="text/javascript"></script>

    <script src="../Script/DateTimePicker.js" type="text/javascript"></script>      
    <script type="text/javascript" src="../Script/ej.web.all.min.js"></script>
    <script src="../Script/CommonCode/CommonValidation.js"></script>

    <script src="../Script/AddEditDetails.js" type="text/javascript"></script>
    <script type="text/javascript" src="../Script/Summary.js"></script>

    <link href="../Css/smoothness/jquery-ui-1.10.3.custom.css" rel="stylesheet" />
    <script type="text/javascript" src="../Script/jquery-ui-1.11.4.js"></script>
    <script src="../Script/Notes.js"></script>

    <script type="text/javascript">


        $(document).ready(function () {

            var paramData = new Object();
            paramData = Summary.PageParams();   // User and patient details are stored in singleton object and returned here
            paramData.HoCode = '<%= HttpUtility.JavaScriptStringEncode(Convert.ToString(Session("HoCode"))) %>';
            paramData.UserCode = '<%= HttpUtility.JavaScriptStringEncode(Convert.ToString(Session("UserCode"))) %>';
            paramData.UserName = '<%= HttpUtility.JavaScriptStringEncode(Convert.ToString(Session("UserName"))) %>';
            paramData.VisitDate = '<%= HttpUtility.JavaScriptStringEncode(Request("VisitDate")) %>';
            paramData.pt_no = '<%= HttpUtility.JavaScriptStringEncode(Request("pt_no")) %>';
            paramData.DoCode = '<%= HttpUtility.JavaScriptStringEncode(Request("DoCode")) %>';
            paramData.VisitNo = '<%= HttpUtility.JavaScriptStringEncode(Request("VisitNo")) %>';
            paramData.CvSlNo = '<%= HttpUtility.JavaScriptStringEncode(Request("CvSlNo")) %>';


            jQuery.ajax({
                type: "POST",
                url: "./EMR.asmx/GetPageData",
                contentType: "application/json; charset=utf-8",
                processData: false,
                dataType: "json",
                data: JSON.stringify(paramData),
                success: OnSuccess,
                error: OnError
            });

            function OnSuccess(response) {

                Summary.AddDummyTemplateToMenu('<%= HttpUtility.JavaScriptStringEncode(Request("Pt_No")) %>'); // Adding ExpandingTemplate To Side Menu to have a global template           
                Summary.renderMenu(response.d);
            };

           
            function OnError() {

            };

          paramData.HoCode = '<%= HttpUtility.JavaScriptStringEncode(Convert.ToString(Session("HoCode"))) %>';
          paramData.UserCode = '<%= HttpUtility.JavaScriptStringEncode(Convert.ToString(Session("UserCode"))) %>';
          paramData.UserName = '<%= HttpUtility.JavaScriptStringEncode(Convert.ToString(Session("UserName"))) %>';
          paramData.pt_no = '<%= HttpUtility.JavaScriptStringEncode(Request("pt_no")) %>';
          paramData.DoCode = '<%= HttpUtility.JavaScriptStringEncode(Request("DoCode")) %>';
          paramData.VisitNo = '<%= HttpUtility.JavaScriptStringEncode(Request("VisitNo")) %>';
          paramData.CvSlNo = '<%= HttpUtility.JavaScriptStringEncode(Request("CvSlNo")) %>';


        });

    </script>

    <style>
        .TitleDisplay {
            width: 100%;
            display: none;
        }

    </style>
</head>
<body>
    <form id="form1" runat="server">
        <div id="SummaryDiv" style="border: none; width: 100%; box-sizing: border-box; padding: 0px;margin-top: 45px;">
            <input type="hidden" id="hdnSelectedID" />
            <input type="hidden" id="hdnChanged" runat="server" />
            <div class="TitleDisplay" id="divtitle">Consultation</div>
            <div id="divToolHead" style="height: 22px; margin-top: 8px; box-shadow: 1px 1px 1px 0px #d6d2d2;">
            </div>
            <div id="divSidePanel" style="overflow: auto;margin-top:4px;float:left;width:4.6%;border-right: 1px solid #f3ecec;display:none;">
        
        
            </div>
            <div id="menucontent" style="overflow: auto;margin-top:4px;float:left;width:100%;">
        
        
            </div>
            <table width="100%" id="tblsigning" style="display: none;">

                <tr style="">
                    <td>
                        <h5 style="padding: 10px;">Electronic Signature is intended to be legally binding equivalent of traditional signature</h5>
                    </td>
                </tr>
                <tr style="">
                    <td>

                        <div class="form-group" style="padding: 10px;">
                            <label for="password" style="width: 15%; font-weight: 500;">Password :</label>

                             <input type="password" id="txtPassword" name="password" class="Mandatory" style="width:90%;" />
                </td>
            </tr>
        </table>
    </div>
    </form>
</body>
</html>
