<%@ WebHandler Language="VB" Class="LaundryLookup" %>
