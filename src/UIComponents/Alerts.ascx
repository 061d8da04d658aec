<%@ Control Language="C#" %>
<div id="divAlert" style="display: none; position: fixed; top: 5px; left: 30%; width: 40%; padding: 8px; background: #ffd; border: 1px solid #999; z-index: 20;" onclick="this.style.display = 'none';"></div>
<script type="text/javascript">
    // Shows a message of a kind (Info, Warning or Error) until it is clicked.
    function ShowError(kind, message) {
        $('#divAlert').text(kind + ': ' + message).show();
    }
</script>
