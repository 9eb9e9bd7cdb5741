/*
 * Exposes a read-only Open API endpoint and client credentials, plus a settable development flag.
 */
using System;
namespace TORVATRA.Player.Silverlight.Settings {
    public interface IOpenApiSettings {
        Uri OpenApiUri { get; }

        bool IsDevelopment { get; set; }

        string ClientId { get; }
        string ClientSercret { get; }
    }
}
