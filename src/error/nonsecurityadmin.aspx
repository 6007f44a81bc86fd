<%@ Page %>
<!DOCTYPE html>
<html>
<head><title>Access denied</title></head>
<body>
  <h1>Access denied</h1>
  <p>You do not hold the Security Administrator role that this page needs.</p>
</body>
</html>
