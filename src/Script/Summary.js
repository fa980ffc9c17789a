// The consultation page's client side: the singleton of user and patient details, the menu of
// the visit's sections, the expanding template and the toolbar (PACS link, signing).
var Summary = (function () {
    var pageParams = {};

    function post(url, data) {
        return jQuery.ajax({
            type: "POST",
            url: url,
            contentType: "application/json; charset=utf-8",
            processData: false,
            dataType: "json",
            data: JSON.stringify(data)
        });
    }

    function sign() {
        if (!$("#tblsigning").is(":visible")) {
            $("#tblsigning").show();
            $("#txtPassword").focus();
            return;
        }
        var message = $("#divToolHead .SignMessage");
        post("./OPConsultation.aspx/SaveSign", {
            paramData: {
                pt_no: pageParams.pt_no, VisitNo: pageParams.VisitNo, DoCode: pageParams.DoCode,
                CvSlNo: pageParams.CvSlNo, password: $("#txtPassword").val()
            }
        }).done(function (response) {
            message.text(response.d === "Y" ? "Signature saved." : "Signature not saved: wrong password.");
        }).fail(function () {
            message.text("Signature not saved.");
        });
    }

    function renderToolbar() {
        var toolHead = $("#divToolHead").empty();
        $("<button type='button' class='NewButton'>Sign</button>").click(sign).appendTo(toolHead);
        toolHead.append("<span class='SignMessage' style='padding: 4px;'></span>");
        $("#txtPassword").off("keydown").keydown(function (e) {
            if (e.which === 13) {   // Enter signs instead of posting the form back
                e.preventDefault();
                sign();
            }
        });
        post("./OPConsultation.aspx/CallPacsLink", { paramdata: { pt_no: pageParams.pt_no } }).done(function (response) {
            if (response.d !== "N") toolHead.prepend(response.d);
        });
    }

    return {
        PageParams: function () {
            return pageParams;
        },

        renderMenu: function (data) {
            var menu = $("#menucontent").empty();
            $.each(data || [], function (i, section) {
                var entry = $("<div class='MenuEntry'></div>").appendTo(menu);
                var head = $("<div class='MenuHead' style='cursor: pointer; font-weight: bold; padding: 4px;'></div>")
                    .text(section.Title + (section.EntryDate ? " (" + section.EntryDate + ", " + section.UserName + ")" : ""))
                    .appendTo(entry);
                var body = $("<div class='MenuBody'></div>").html(section.Html).appendTo(entry);
                head.click(function () { body.toggle(); });
            });
            renderToolbar();
        },

        AddDummyTemplateToMenu: function (ptNo) {
            $("<div class='ExpandingTemplate' style='cursor: pointer; padding: 4px;'>Expand all</div>")
                .attr("title", "Expand every section of patient " + ptNo)
                .click(function () { $("#menucontent .MenuBody").show(); })
                .appendTo($("#divSidePanel").show());
            $("#menucontent").css("width", "95%");
        }
    };
})();
