SELECT * FROM BatchDef WHERE BatchDefID = @BatchDefID
