<%@ Control Language="VB" ClassName="Alerts" %>
