-- Registers a new item of a rights table and gives its right to the table's default group (none
-- when that is the None group); with @bDeleteRelationships <> 0 the item's earlier rights go first.
DELETE FROM ProfileRights WHERE TableType = @lTableType AND RightID = @strRightID AND @bDeleteRelationships <> 0;
INSERT OR IGNORE INTO ProfileRightItem (TableType, RightID, Name) VALUES (@lTableType, @strRightID, @strRightID);
INSERT OR IGNORE INTO ProfileRights (ProfileKey, TableType, RightID)
    SELECT d.GroupKey, d.TableType, @strRightID FROM ProfileDefaultGroup d JOIN Profile p ON p.ProfileKey = d.GroupKey
    WHERE d.TableType = @lTableType AND p.Special <> 3;
