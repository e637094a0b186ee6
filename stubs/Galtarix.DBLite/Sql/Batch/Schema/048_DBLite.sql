-- What the capture runtime's stand-in for custom modules (stubs/Galtarix.DBLite) keeps with a batch
-- beside the import's tables (stubs/Galtarix.AscentCaptureModule, 038_Import.sql).

-- The custom modules (by name) that have closed the batch: a ready batch waits for each that has not.
CREATE TABLE BatchCustomModule (
    Name TEXT PRIMARY KEY
);

-- The strings that modules keep with the batch, each under a name.
CREATE TABLE BatchCustomStorage (
    Name TEXT PRIMARY KEY,
    Value TEXT
);

-- A batch closed in the Error state keeps the error's number and text.
ALTER TABLE ImportBatch ADD COLUMN ErrorCode INTEGER;
ALTER TABLE ImportBatch ADD COLUMN ErrorText TEXT;

-- A document's confidence (0 to 100), once a module has given one.
ALTER TABLE ImportDocument ADD COLUMN Confidence INTEGER;
