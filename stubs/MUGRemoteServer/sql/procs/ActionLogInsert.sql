-- Logs action @ActionCode (e.g. ObjectView) of @UserName at @LocationCode on object @O_ID.
INSERT INTO ActionLog (LocationCode, UserName, ActionCode, O_ID) VALUES (@LocationCode, @UserName, @ActionCode, @O_ID);
