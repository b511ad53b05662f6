<%@ WebService Class="elementosParaConsultar" %>
