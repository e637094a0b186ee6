DELETE FROM AcisIdMap WHERE lower(trim(BatchDefGUID, '{}')) = lower(trim(@strBatchDefGUID, '{}'))
