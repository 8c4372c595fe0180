<%@ Control Language="VB" ClassName="ToolBar" %>
