-- The modules (process IDs) that have closed the batch, as the capture runtime's stand-in
-- (stubs/Galtarix.Ascent) keeps them: a ready batch waits for each module that has not.
CREATE TABLE BatchModule (
    ProcessID INTEGER PRIMARY KEY
);
