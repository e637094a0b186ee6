-- Setup objects that the Administration module's stand-in (stubs/Galtarix.AscentCaptureAdminMod)
-- lists beside the batch classes (BatchDef) and document classes (DocumentDef): the field types, the
-- folder classes with their index fields, the recognition profiles, and the strings that extensions
-- keep with a batch class under a name.
CREATE TABLE FieldType (
    FieldTypeID INTEGER PRIMARY KEY,
    Name TEXT NOT NULL
);

CREATE TABLE FolderDef (
    FolderDefID INTEGER PRIMARY KEY,
    Name TEXT NOT NULL
);

CREATE TABLE FolderIndexField (
    FolderIndexFieldID INTEGER PRIMARY KEY,
    FolderDefID INTEGER NOT NULL REFERENCES FolderDef,
    Name TEXT NOT NULL,
    OrderNumber INTEGER NOT NULL DEFAULT 0
);

CREATE TABLE RecognitionProfile (
    RecognitionProfileID INTEGER PRIMARY KEY,
    Name TEXT NOT NULL
);

CREATE TABLE BatchDefCustomStorage (
    BatchDefID INTEGER NOT NULL REFERENCES BatchDef,
    Name TEXT NOT NULL,
    Value TEXT,
    PRIMARY KEY (BatchDefID, Name)
);
