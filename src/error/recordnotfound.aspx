<%@ Page %>
<!DOCTYPE html>
<html>
<head><title>Record not found</title></head>
<body>
  <h1>Record not found</h1>
  <p>The record that was asked for was not found: <%: Session["FunctionCall"] %></p>
</body>
</html>
