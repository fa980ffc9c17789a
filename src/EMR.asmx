<%@ WebService Language="VB" CodeBehind="EMR.asmx.vb" Class="EMR" %>
