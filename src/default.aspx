<%@ Page %>
<!DOCTYPE html>
<html>
<head><title>Password Generator Policies</title></head>
<body>
  <h1>Password Generator Policies</h1>
  <p><a href="add.aspx">Add a password generator policy</a></p>
</body>
</html>
