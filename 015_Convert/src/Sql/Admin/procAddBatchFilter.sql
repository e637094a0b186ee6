-- Stores a user's batch filter for a module, replacing one of the same ID.
INSERT OR REPLACE INTO BatchFilter (UserID, ProcessID, FilterID, BatchFilter) VALUES (@UserID, @ProcessID, @FilterID, @BatchFilter);
