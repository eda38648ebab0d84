''' <summary>
''' Holds one shared instance of each listed ClasesGestionIntegral class as a public module field,
''' each created with New when the module initializes, so every form and module works with the same
''' objects and whatever state they keep. Each field carries its class's own name, so unqualified
''' uses such as clsUtilidades.esNumero in mdlSistema go through these shared instances.
''' </summary>
Module ModuloDefinicionesDeClases

    'Definición de Clases
    Public clsCliente As New ClasesGestionIntegral.clsCliente
    Public clsConfiguracionSistema As New ClasesGestionIntegral.clsConfiguracionSistema
    Public clsItem_Pedido As New ClasesGestionIntegral.clsItem_Pedido
    Public clsItems_Pedidos As New ClasesGestionIntegral.clsItems_Pedidos
    Public clsLista_Precio As New ClasesGestionIntegral.clsLista_Precio
    Public clsLog_Pedido_Remoto As New ClasesGestionIntegral.clsLog_Pedido_Remoto
    Public clsPedido As New ClasesGestionIntegral.clsPedido
    Public clsPedido_Carrito As New ClasesGestionIntegral.clsPedido_Carrito
    Public clsPedidos As New ClasesGestionIntegral.clsPedidos
    Public clsPedidos_Carrito As New ClasesGestionIntegral.clsPedidos_Carrito
    Public clsProducto_Marca As New ClasesGestionIntegral.clsProducto_Marca
    Public clsProducto_Rubro As New ClasesGestionIntegral.clsProducto_Rubro
    Public clsProducto_x_Item_Pedido As New ClasesGestionIntegral.clsProducto_x_Item_Pedido
    Public clsProductos As New ClasesGestionIntegral.clsProductos
    Public clsProductos_Marcas As New ClasesGestionIntegral.clsProductos_Marcas
    Public clsProductos_Rubros As New ClasesGestionIntegral.clsProductos_Rubros
    Public clsProductos_x_Items_Pedidos As New ClasesGestionIntegral.clsProductos_x_Items_Pedidos
    Public clsUtilidades As New ClasesGestionIntegral.clsUtilidades

End Module
