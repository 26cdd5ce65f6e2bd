-- Ventas: cliente, ciudad, importe y fecha de cada venta
-- $TART --
SELECT Id, Cliente, Ciudad, Importe, Fecha
FROM Ventas
