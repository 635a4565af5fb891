<%@ Page Language="C#" AutoEventWireup="false" Inherits="ESWeb10.ESWeb10.FileUpload" %>
<!DOCTYPE html>
<html><head><meta charset="utf-8" /><title>upload</title>
<script type="text/javascript">
  // The upload's outcome for the form that holds this frame: an error text, or the stored file's name and its own name.
  function feedback(err, no, opType, fileName) { if (parent != window && parent.uploadFeedback) parent.uploadFeedback(err, no, opType, fileName); else if (err) alert(err); }
  function cancelUpload() { if (parent != window && parent.cancelUpload) parent.cancelUpload(); }
</script></head>
<body>
<form id="UploadForm" runat="server" enctype="multipart/form-data">
  <input type="file" id="File1" runat="server" />
  <input type="hidden" id="OpType" runat="server" value="InsertFile" />
  <input type="hidden" id="ExtraParas" runat="server" />
  <input type="hidden" id="hidFldId" runat="server" />
  <input type="hidden" id="hidUrl" runat="server" />
  <input type="submit" value="上传" />
</form>
</body></html>
