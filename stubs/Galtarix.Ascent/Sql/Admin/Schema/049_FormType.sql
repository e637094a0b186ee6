-- The form types of the document classes, by which the capture runtime's stand-in
-- (stubs/Galtarix.Ascent) knows an imported document's form type and class. RegisterAllPages 1:
-- every page of a document of this form type is registered, not only the first.
CREATE TABLE FormType (
    FormTypeID INTEGER PRIMARY KEY,
    DocumentDefID INTEGER NOT NULL REFERENCES DocumentDef,
    Name TEXT NOT NULL,
    RegisterAllPages INTEGER NOT NULL DEFAULT 0
);
