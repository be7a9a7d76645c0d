namespace TormeVex.Configurator { }
